/*
 * Loads and saves the DWG conversion settings as indented JSON at a fixed path under the shared
 * program data folder. A read or parse failure in Load is logged rather than thrown, and like a
 * missing result it gives a fresh AppConfig with default Local settings. Save writes back whatever
 * config it is given.
 */
using System;
using System.IO;
using Newtonsoft.Json;
using ZenlaVia.Core.Libs.BimDwg.Config;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Libs.BimDwg
{
    /// <summary>
    /// DWG转换设置的读写（%ProgramData%\RenreVia\BimEngineDwg\AppConfig.json）
    /// </summary>
    public class AppConfigManager
    {
        public static string ConfigFilePath
        {
            get { return Path.Combine(DriverUtil.PragramData_RenreVia, "BimEngineDwg", "AppConfig.json"); }
        }

        /// <summary>
        /// 读取设置；没有或读不出时为默认设置
        /// </summary>
        public static AppConfig Load()
        {
            try
            {
                var config = JsonConvert.DeserializeObject<AppConfig>(FileAccessHelper.ReaderTxtFile(ConfigFilePath));
                // A file holding the JSON literal null deserializes to null, so this check sends
                // that case to the default config too.
                if (config != null)
                    return config;
            }
            catch (Exception ex)
            {
                LogService.Log("AppConfigManager.Load", ex.Message);
            }
            return new AppConfig();
        }

        public static void Save(AppConfig config)
        {
            FileAccessHelper.WriteTxtFile(JsonConvert.SerializeObject(config, Formatting.Indented), ConfigFilePath);
        }
    }
}
