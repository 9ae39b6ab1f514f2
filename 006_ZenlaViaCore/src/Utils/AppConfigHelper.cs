using System.Configuration;

namespace ZenlaVia.Core.Utils
{
    public class AppConfigHelper
    {
        /// <summary>
        /// Writes a key of the program's app.config appSettings and reloads the section.
        /// </summary>
        public static void SaveAppSetting(string key, string value)
        {
            Configuration config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
            if (config.AppSettings.Settings[key] == null)
                config.AppSettings.Settings.Add(key, value);
            else
                config.AppSettings.Settings[key].Value = value;
            config.Save(ConfigurationSaveMode.Modified);
            ConfigurationManager.RefreshSection("appSettings");
        }
    }
}
