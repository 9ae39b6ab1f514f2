/*
 * Supplies every piece of interface text in Chinese and English. Each property calls Text on every
 * read, and Text asks MultiLanguage for the current language, so nothing is cached and a language
 * change shows up on the next read. Properties come in name/description pairs for the export
 * options, followed by dialog, message, label and button text. The message strings that contain
 * {0} are format strings, and the caller fills them with string.Format.
 */
namespace RenreVia.BimEngine.Navisworks.Helpers.Languages
{
    /// <summary>
    /// 界面文本（中文 / 英文，随 MultiLanguage 的当前语言）
    /// </summary>
    public static class Strings
    {
        private static string Text(string chinese, string english)
        {
            // The comparison is exact and case-sensitive, so any other value gives the Chinese
            // text, including "english", an empty string or null.
            return MultiLanguage.GetDefaultLanguage() == "English" ? english : chinese;
        }

        public static string FeatureNameExcludeProperties => Text("排除属性", "Exclude properties");
        public static string FeatureDescriptionExcludeProperties => Text("不导出图元的属性数据", "Do not export element properties");
        public static string FeatureNameExcludeTexture => Text("排除纹理", "Exclude texture");
        public static string FeatureDescriptionExcludeTexture => Text("不导出材质的纹理贴图", "Do not export material textures");
        public static string FeatureNameExcludeLines => Text("排除模型线", "Exclude lines");
        public static string FeatureDescriptionExcludeLines => Text("不导出模型中的线", "Do not export model lines");
        public static string FeatureNameExcludePoints => Text("排除模型点", "Exclude points");
        public static string FeatureDescriptionExcludePoints => Text("不导出模型中的点", "Do not export model points");
        public static string FeatureNameOnlySelected => Text("仅导出选中图元", "Only selected");
        public static string FeatureDescriptionOnlySelected => Text("不导出未选中的图元", "Do not export unselected elements");
        public static string FeatureNameGenerateElementData => Text("生成图元数据", "Generate element data");
        public static string FeatureDescriptionGenerateElementData => Text("为每个图元生成数据文件", "Generate a data file for each element");
        public static string FeatureNameGenerateModelsDb => Text("生成属性数据库", "Generate property database");
        public static string FeatureDescriptionGenerateModelsDb => Text("生成 model.sdb 属性数据库，用于剖切、测量和分析", "Generate the model.sdb property database for section, measure and analysis");
        public static string FeatureNameGenerateThumbnail => Text("生成缩略图", "Generate thumbnail");
        public static string FeatureDescriptionGenerateThumbnail => Text("生成模型预览图", "Generate a model preview image");
        public static string DialogTitleSelectTarget => Text("选择保存位置", "Select target");
        /// <summary>
        /// Uses the WinForms file-dialog filter form "description|pattern", so the text left of the
        /// bar is what the user sees and *.svfzip is what the dialog matches.
        /// </summary>
        public static string DialogFilterSvfzip => Text("SVF 压缩包(*.svfzip)|*.svfzip", "SVF package (*.svfzip)|*.svfzip");
        public static string MessageSelectProject => Text("请选择项目", "Please select a project");
        public static string MessageSelectOutputPathFirst => Text("请先设置本地模型保存路径", "Please set the local model path first");
        /// <summary>
        /// Takes one format argument, the elapsed time, and the caller supplies it through
        /// string.Format.
        /// </summary>
        public static string MessageOperationSuccessAndElapsedTime => Text("操作成功！(耗时: {0})", "Operation succeeded! (elapsed: {0})");
        public static string MessageOperationFailureAndElapsedTime => Text("操作失败！(耗时: {0})", "Operation failed! (elapsed: {0})");
        /// <summary>
        /// The {0} placeholder takes one argument, which the caller supplies.
        /// </summary>
        public static string MessageFileSaveFailure => Text("文件保存失败：{0}", "Failed to save the file: {0}");
        /// <summary>
        /// Worded as a question, so it fits a prompt whose answer decides whether the conversion
        /// runs again.
        /// </summary>
        public static string MessageExportBdipFail => Text("模型轻量化失败，是否重试？", "Model conversion failed. Retry?");
        public static string MessageUploadBdipFail => Text("创建上传任务失败，是否重试？", "Failed to create the upload task. Retry?");
        public static string LabelHideExportOptions => Text("隐藏转换参数设置", "Hide conversion parameter settings");
        public static string LabelChangeExportOptions => Text("更改转换参数设置", "Change conversion parameter settings");
        public static string ButtonCancel => Text("取消", "Cancel");
    }
}
