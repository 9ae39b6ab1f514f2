/*
 * Carries the conversion settings that AppConfigManager writes to config.json. The constructor
 * starts with an empty path, no style and an empty feature list, so a new instance never holds a
 * null list.
 */
using System.Collections.Generic;
using System.Linq;
using Obmevan.ForgeEngine.Common.Formats.Svf.Navisworks;

namespace RenreVia.BimEngine.Navisworks.Core.Model
{
    /// <summary>
    /// 本地转换设置：上次的输出路径、视觉样式和选中的功能
    /// </summary>
    [System.Serializable]
    public class AppLocalConfig
    {
        public string LastTargetPath { get; set; }

        public string VisualStyle { get; set; }

        public List<FeatureType> Features { get; set; }

        public AppLocalConfig()
        {
            LastTargetPath = string.Empty;
            VisualStyle = null;
            Features = new List<FeatureType>();
        }

        /// <summary>
        /// The feature list is copied, so editing the clone's list leaves the original unchanged,
        /// and a null list becomes an empty one.
        /// </summary>
        public AppLocalConfig Clone()
        {
            return new AppLocalConfig
            {
                LastTargetPath = LastTargetPath,
                VisualStyle = VisualStyle,
                Features = Features?.ToList() ?? new List<FeatureType>()
            };
        }
    }
}
