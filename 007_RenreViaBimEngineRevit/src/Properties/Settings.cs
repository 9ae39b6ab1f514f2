/*
 * Application-scoped settings, each read by name through the base class indexer with the
 * attribute's default when the configuration gives no value. All properties are read-only, and
 * Default returns one shared instance.
 */
namespace RenreVia.BimEngine.Revit.Properties
{
    /// <summary>
    /// 插件设置（版本号、网址、语言）；宿主程序的 .config 可覆盖默认值
    /// </summary>
    internal sealed class Settings : System.Configuration.ApplicationSettingsBase
    {
        /// <summary>
        /// Synchronized wraps the instance so that access from several threads is serialized.
        /// </summary>
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [System.Configuration.ApplicationScopedSetting]
        [System.Configuration.DefaultSettingValue("1.0.0")]
        public string AppVersion
        {
            // The indexer key must match the property name exactly, or the base class throws
            // SettingsPropertyNotFoundException.
            get { return (string)this["AppVersion"]; }
        }

        [System.Configuration.ApplicationScopedSetting]
        [System.Configuration.DefaultSettingValue("http://www.vendor.example/")]
        public string BimServerUrl
        {
            get { return (string)this["BimServerUrl"]; }
        }

        [System.Configuration.ApplicationScopedSetting]
        [System.Configuration.DefaultSettingValue("http://static.cloud.modelhub.example/helpVideo/")]
        public string BimHelpServerUrl
        {
            get { return (string)this["BimHelpServerUrl"]; }
        }

        [System.Configuration.ApplicationScopedSetting]
        [System.Configuration.DefaultSettingValue("https://bdip.example/download")]
        public string BimUpdateServerUrl
        {
            get { return (string)this["BimUpdateServerUrl"]; }
        }

        [System.Configuration.ApplicationScopedSetting]
        [System.Configuration.DefaultSettingValue("")]
        public string QqGroupKey
        {
            // The default is empty, so the key stays empty unless the configuration sets one.
            get { return (string)this["QqGroupKey"]; }
        }

        [System.Configuration.ApplicationScopedSetting]
        [System.Configuration.DefaultSettingValue("http://cloud.modelhub.example")]
        public string BdipCloudServerUrl
        {
            get { return (string)this["BdipCloudServerUrl"]; }
        }

        [System.Configuration.ApplicationScopedSetting]
        [System.Configuration.DefaultSettingValue("Chinese")]
        public string Language
        {
            // MultiLanguage also falls back to "Chinese" when the value is empty, so both an unset
            // and an empty setting give Chinese.
            get { return (string)this["Language"]; }
        }
    }
}
