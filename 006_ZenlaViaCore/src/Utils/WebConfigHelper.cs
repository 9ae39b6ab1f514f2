/*
 * Reads text and flag values from the appSettings section of the application's configuration file.
 * Every lookup goes through GetAppSettingsValue, which reloads the section first, so edits to the
 * file are seen without a restart. A missing key becomes an empty string, never null.
 */
using System.Configuration;

namespace ZenlaVia.Core.Utils
{
    /// <summary>
    /// WebConfigHelper
    /// </summary>
    public class WebConfigHelper
    {
        /// <summary>
        /// GetAppSettingsValue
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public static string GetAppSettingsValue(string key)
        {
            // RefreshSection drops the cached section so the next read comes from the file, at the
            // cost of a file read on each call.
            ConfigurationManager.RefreshSection("appSettings");
            return ConfigurationManager.AppSettings[key] ?? string.Empty;
        }

        /// <summary>
        /// WebBaseUrl
        /// </summary>
        /// <returns></returns>
        public static string GetAppSetting__WebBaseUrl()
        {
            return GetAppSettingsValue("WebBaseUrl");
        }

        /// <summary>
        /// TemplatHtmlPath
        /// </summary>
        /// <returns></returns>
        public static string GetAppSetting__TemplatHtmlPath()
        {
            return GetAppSettingsValue("TemplatHtmlPath");
        }

        /// <summary>
        /// LogPath
        /// </summary>
        /// <returns></returns>
        public static string GetAppSetting__LogPath()
        {
            return GetAppSettingsValue("LogPath");
        }

        /// <summary>
        /// LogXmlPath
        /// </summary>
        /// <returns></returns>
        public static string GetAppSetting__LogXmlPath()
        {
            return GetAppSettingsValue("LogXmlPath");
        }

        /// <summary>
        /// GetAppSetting__LogUserPassowrd
        /// </summary>
        /// <returns></returns>
        public static bool GetAppSetting__LogUserPassowrd()
        {
            var s = GetAppSettingsValue("LogUserPassowrd");

            // A flag is true only for the exact lowercase text "true"; "True", "1" or a missing
            // key give false.
            return "true".Equals(s);
        }

        /// <summary>
        /// LogXmlBack
        /// </summary>
        /// <returns></returns>
        public static bool GetAppSetting__LogXmlBack()
        {
            var s = GetAppSettingsValue("LogXmlBack");

            // Uses the same exact lowercase "true" rule as the other flags.
            return "true" == s;
        }

        /// <summary>
        /// GetAppSetting__LogSession
        /// </summary>
        /// <returns></returns>
        public static bool GetAppSetting__LogSession()
        {
            var s = GetAppSettingsValue("LogSession");

            // Uses the same exact lowercase "true" rule; a missing key means false.
            return "true" == s;
        }
    }
}
