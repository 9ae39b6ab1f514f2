/*
 * Reads and writes the plug-in's JSON settings under the shared ProgramData folder. Errors while
 * reading are logged with their message and Load falls back to a fresh AppConfig. A null Local
 * section is replaced, so callers can read Local without a check. Save writes only the Local
 * section, so other AppConfig data held in memory is not kept.
 */
using Newtonsoft.Json;
using RenreVia.BimEngine.Navisworks.Utility;
using System;
using System.IO;

namespace RenreVia.BimEngine.Navisworks.Config
{
    /// <summary>
    /// 插件配置的读写：ProgramData\RenreVia\RenreVia.BimEngine.Navisworks\config.json
    /// </summary>
    public static class AppConfigManager
    {
        public static string ConfigFilePath
        {
            get { return Path.Combine(DriverUtil.PragramData_RenreVia, "RenreVia.BimEngine.Navisworks", "config.json"); }
        }

        /// <summary>
        /// 读取配置；没有或读取失败时返回默认配置
        /// </summary>
        public static AppConfig Load()
        {
            try
            {
                if (File.Exists(ConfigFilePath))
                {
                    AppConfig config = JsonConvert.DeserializeObject<AppConfig>(File.ReadAllText(ConfigFilePath));
                    // JSON text that is just null deserializes to a null config, which also ends
                    // in the default.
                    if (config != null)
                    {
                        if (config.Local == null) config.Local = new Core.Model.AppLocalConfig();
                        return config;
                    }
                }
            }
            catch (Exception ex)
            {
                LogService.Log("读取配置失败：" + ex.Message);
            }
            return new AppConfig();
        }

        /// <summary>
        /// 保存本地转换设置（登录信息不写入，由桌面端缓存）
        /// </summary>
        public static void Save(AppConfig config)
        {
            // WriteAllText fails when the folder is missing, so the folder is created first. A
            // null config throws when its Local is read.
            Directory.CreateDirectory(Path.GetDirectoryName(ConfigFilePath));
            File.WriteAllText(ConfigFilePath, JsonConvert.SerializeObject(new AppConfig { Local = config.Local }, Formatting.Indented));
        }
    }
}
