/*
 * Serializable settings object for a DWG conversion: input paths, target path, tool paths, visual
 * style, detail level, grouping and feature list. The constructor fills defaults, and Clone makes
 * a copy whose Features list can change independently.
 */
using System.Collections.Generic;
using System.Linq;
using Obmevan.ForgeEngine.Common.Formats.Svf.Dwg;

namespace ZenlaVia.Core.Libs.BimDwg.Config
{
    [System.Serializable]
    public class AppLocalConfig
    {

        public string InputFilePath { get; set; }
        public string[] InputFilesPath { get; set; }
        public string LastTargetPath { get; set; }

        public string CreatePropDbToolsPath { get; set; }

        public string CreateThumbnailToolsPath { get; set; }


        public string VisualStyle { get; set; }

        public int LevelOfDetail { get; set; }

        public int GroupingByLevel { get; set; }

        public List<FeatureType> Features { get; set; }

        public AppLocalConfig()
        {
            InputFilePath = string.Empty;
            LastTargetPath = string.Empty;
            InputFilesPath = null;
            //宿主的参数默认值
            VisualStyle = null;
            // -1 and the null VisualStyle set above stand for "not set"; CreatePropDbToolsPath and
            // CreateThumbnailToolsPath stay null.
            LevelOfDetail = -1;
            GroupingByLevel = 1;
            Features = new List<FeatureType>();
        }



        /// <summary>
        /// Scalar and string values are copied directly, but the InputFilesPath array is shared, so
        /// editing its elements affects both objects. Features gets a new list, and a null Features
        /// becomes an empty list.
        /// </summary>
        public AppLocalConfig Clone()
        {
            var o = new AppLocalConfig
            {
                InputFilePath = InputFilePath,
                InputFilesPath = InputFilesPath,
                LastTargetPath = LastTargetPath,
                CreatePropDbToolsPath = CreatePropDbToolsPath,
                CreateThumbnailToolsPath = CreateThumbnailToolsPath,
                VisualStyle = VisualStyle,
                LevelOfDetail = LevelOfDetail,
                GroupingByLevel = GroupingByLevel,
            };
            //复制list
            o.Features = Features?.ToList() ?? new List<FeatureType>();
            return o;
        }

    }
}
