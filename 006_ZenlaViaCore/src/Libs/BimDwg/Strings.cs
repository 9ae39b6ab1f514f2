/*
 * Supplies the two-language title and description of each DWG conversion feature. Every property
 * calls Text on each read, so the language follows CultureInfo.CurrentUICulture at the moment of
 * access rather than being fixed once.
 */
using System.Globalization;

namespace ZenlaVia.Core.Libs.BimDwg
{
    /// <summary>
    /// DWG 转换功能项的名称和说明（中文 / 英文，随界面线程的区域设置）
    /// </summary>
    public static class Strings
    {
        private static string Text(string chinese, string english)
        {
            // Only the exact name "en-US" picks English; "en-GB", "en" or any other culture falls
            // back to Chinese.
            return CultureInfo.CurrentUICulture.Name == "en-US" ? english : chinese;
        }

        /// <summary>
        /// Each feature has a FeatureName and FeatureDescription pair, and both are recomputed on
        /// every read, so a string kept by a caller stays in the language of the moment it was
        /// read.
        /// </summary>
        public static string FeatureNameExportMode2D => Text("导出二维", "Export 2D");
        public static string FeatureDescriptionExportMode2D => Text("导出图纸的二维视图", "Export the 2D views of the drawing");
        public static string FeatureNameGenerateLeaflet => Text("生成瓦片", "Generate leaflet");
        public static string FeatureDescriptionGenerateLeaflet => Text("为二维视图生成瓦片图", "Generate leaflet tiles for the 2D views");
        public static string FeatureNameExportMode3D => Text("导出三维", "Export 3D");
        public static string FeatureDescriptionExportMode3D => Text("导出图纸的三维模型", "Export the 3D model of the drawing");
        public static string FeatureNameIncludeInvisibleLayers => Text("包含隐藏图层", "Include invisible layers");
        public static string FeatureDescriptionIncludeInvisibleLayers => Text("导出关闭或冻结的图层", "Export layers that are off or frozen");
        public static string FeatureNameIncludeLayouts => Text("包含布局", "Include layouts");
        public static string FeatureDescriptionIncludeLayouts => Text("导出图纸中的布局", "Export the layouts of the drawing");
        public static string FeatureNameGenerateModelsDb => Text("生成属性数据库", "Generate property database");
        public static string FeatureDescriptionGenerateModelsDb => Text("生成 model.sdb 属性数据库", "Generate the model.sdb property database");
        public static string FeatureNameGenerateThumbnail => Text("生成缩略图", "Generate thumbnail");
        public static string FeatureDescriptionGenerateThumbnail => Text("生成图纸预览图", "Generate a drawing preview image");
    }
}
