/*
 * Describes one DWG conversion feature for display: type, title, description and availability are
 * set by the constructor and read-only afterwards. Selected starts from the constructor's value,
 * and because its setter is private it can change later only through ChangeSelected.
 */
using System.Collections.Generic;

namespace ZenlaVia.Core.Model.ModelTrans.Dwg
{
    /// <summary>
    /// DWG转换功能项
    /// </summary>
    public class FeatureInfo
    {
        public Obmevan.ForgeEngine.Common.Formats.Svf.Dwg.FeatureType Type { get; }

        public string Title { get; }

        public string Description { get; }

        /// <summary>
        /// 可用（不可用的功能不参与转换）
        /// </summary>
        public bool Enabled { get; }

        public bool Selected { get; private set; }

        public FeatureInfo(Obmevan.ForgeEngine.Common.Formats.Svf.Dwg.FeatureType type, string title, string description, bool enabled, bool selected)
        {
            Type = type;
            Title = title;
            Description = description;
            Enabled = enabled;
            Selected = selected;
        }

        /// <summary>
        /// 改变选中状态（features 为全部功能项）
        /// </summary>
        public void ChangeSelected(List<FeatureInfo> features, bool selected)
        {
            Selected = selected;
        }
    }
}
