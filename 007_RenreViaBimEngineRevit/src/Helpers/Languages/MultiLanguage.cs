namespace RenreVia.BimEngine.Revit.Helpers.Languages
{
    /// <summary>
    /// 多语言
    /// </summary>
    public class MultiLanguage
    {
        /// <summary>
        /// 当前语言："Chinese" 或 "English"（设置 Language，默认中文）
        /// </summary>
        public static string GetDefaultLanguage()
        {
            string language = Properties.Settings.Default.Language;
            return string.IsNullOrEmpty(language) ? "Chinese" : language;
        }
    }
}
