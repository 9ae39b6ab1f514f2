/*
 * Applies a form's localized resources at run time in the language saved in the user settings.
 * LoadLanguage maps "English" to the en culture and any other value, an empty setting included, to
 * zh-CN. It then applies the form's own "$this" resources and walks its controls recursively by
 * name.
 */
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Navisworks.Helpers.Languages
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

        /// <summary>
        /// 按当前语言重新应用窗体及其控件的资源（英文取 .en 资源，没有时用默认资源）
        /// </summary>
        public static void LoadLanguage(Form form)
        {
            CultureInfo culture = new CultureInfo(GetDefaultLanguage() == "English" ? "en" : "zh-CN");
            ComponentResourceManager resources = new ComponentResourceManager(form.GetType());
            resources.ApplyResources(form, "$this", culture);
            ApplyResources(resources, form.Controls, culture);
        }

        private static void ApplyResources(ComponentResourceManager resources, Control.ControlCollection controls, CultureInfo culture)
        {
            foreach (Control control in controls)
            {
                resources.ApplyResources(control, control.Name, culture);
                // The recursion reaches controls nested inside containers. A control whose Name
                // has no resource entries keeps its current values.
                ApplyResources(resources, control.Controls, culture);
            }
        }
    }
}
