/*
 * Holds the plug-in's read-only application settings, the version text and the language, each with
 * a built-in default that the host's .config file can override.
 */
namespace RenreVia.BimEngine.Navisworks.Properties
{
    /// <summary>
    /// 插件设置（版本号、语言）；宿主程序的 .config 可覆盖默认值
    /// </summary>
    internal sealed class Settings : System.Configuration.ApplicationSettingsBase
    {
        /// <summary>
        /// A single synchronized instance shared through Default, so reads from several threads go
        /// through one lock.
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
            // Reads the value from the .config file, or "1.0.0" when it is absent.
            // Application-scoped settings have no setter here, so the value cannot be changed at
            // runtime.
            get { return (string)this["AppVersion"]; }
        }

        [System.Configuration.ApplicationScopedSetting]
        [System.Configuration.DefaultSettingValue("Chinese")]
        public string Language
        {
            get { return (string)this["Language"]; }
        }
    }
}
