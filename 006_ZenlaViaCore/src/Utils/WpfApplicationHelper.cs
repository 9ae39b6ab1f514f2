/*
 * Resolves the program's working paths (configuration, Nginx, Tomcat and update folders), all
 * built under ApplicationPath, which reads the work path held in AppData or falls back to the
 * current directory. The setter writes that same AppData field, so every path below follows it.
 * Step1_Init is the first startup step: it loads the proxy settings, the configuration index and
 * the item for one chosen platform code into AppData, builds the model conversion entity, and
 * creates a client number when none is stored.
 */
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model.Conf;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Service.Trans;
using System;
using System.IO;
using System.Linq;

namespace ZenlaVia.Core.Utils
{
    public class WpfApplicationHelper
    {
        public static string ApplicationPath
        {
            get
            {
                // When no work path is set, this falls back to the current directory with a
                // trailing backslash.
                if (string.IsNullOrEmpty(AppData.ProgramWorkFilePath))
                {
                    return Environment.CurrentDirectory + "\\";
                }
                else
                {
                    // The stored work path is returned as it is, so whether it ends in a separator
                    // depends on what was set; the Path.Combine callers below work either way.
                    return AppData.ProgramWorkFilePath;
                }
            }
            set
            {
                // Writing straight to AppData means every path property below changes with it on
                // its next read.
                AppData.ProgramWorkFilePath = value;
            }
        }

        /// <summary>
        /// 应用运行路径
        /// </summary>
        public static string ApplicationRunPath
        {
            get
            {
                // This is the full path of the running executable; the protocol command
                // registration relies on it.
                return System.Windows.Forms.Application.ExecutablePath;
            }
        }

        public static string SystemInstallPath_ProgramFilesX86
        {
            get
            {
                // On a 32-bit Windows this folder is the ordinary Program Files folder.
                return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86);
            }
        }

        public static string SystemInstallPath_ProgramFilesX86_RenreVia
        {
            get
            {
                // The same base folder as above with one fixed sub-folder appended; it does not
                // depend on ApplicationPath.
                return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "CydetecRenreVia");
            }
        }

        /// <summary>
        /// 启动程序所在目录（主程序更新解压到这里）
        /// </summary>
        public static string ApplicationStartupPath
        {
            get
            {
                return System.Windows.Forms.Application.StartupPath;
            }
        }

        /// <summary>
        /// 配置索引文件 Conf\Index.conf
        /// </summary>
        public static string ApplicationConfPathName
        {
            get
            {
                // Combines the base path, the configuration folder constant, and the index name
                // joined to the extension constant.
                return Path.Combine(ApplicationPath, ConstantDefine.Bdip配置文件_目录_Conf2, ConstantDefine.Bdip配置文件名_Index + ConstantDefine.Bdip配置文件名_后缀名);
            }
        }

        /// <summary>
        /// 平台配置文件 Conf\{bdipCode}.conf
        /// </summary>
        public static string GetApplicationConfPath(string bdipCode)
        {
            return Path.Combine(ApplicationPath, ConstantDefine.Bdip配置文件_目录_Conf2, bdipCode + ConstantDefine.Bdip配置文件名_后缀名);
        }

        /// <summary>
        /// 用户配置文件 Conf\{bdipCode}.user.conf
        /// </summary>
        public static string GetUserConfPath(string bdipCode)
        {
            return Path.Combine(ApplicationPath, ConstantDefine.Bdip配置文件_目录_Conf2, bdipCode + ConstantDefine.Bdip用户配置文件名_后缀名);
        }

        /// <summary>
        /// 代理设置文件 Conf\ProxySet.conf
        /// </summary>
        public static string GetProxySetConfPath()
        {
            return Path.Combine(ApplicationPath, ConstantDefine.Bdip配置文件_目录_Conf2, "ProxySet" + ConstantDefine.Bdip配置文件名_后缀名);
        }

        /// <summary>
        /// Nginx目录，以分隔符结尾（命令文件名直接接在后面）
        /// </summary>
        public static string ApplicationNginxPathName
        {
            get
            {
                // Path.Combine adds no trailing separator, so one is appended here for callers
                // that concatenate a file name directly.
                return Path.Combine(ApplicationPath, ConstantDefine.Bdip配置文件_目录_Nginx2) + Path.DirectorySeparatorChar;
            }
        }

        /// <summary>
        /// Tomcat\conf\server.xml
        /// </summary>
        public static string ApplicationStartupInstallTomcatServerXml
        {
            get
            {
                return Path.Combine(ApplicationPath, ConstantDefine.Bdip配置文件_目录_Tomcat2, "conf", ConstantDefine.Bdip安装_安装目录_Tomcat_serverxml);
            }
        }

        /// <summary>
        /// 更新目录 Update\{bdipCode}\{appVer1}
        /// </summary>
        private static string GetApplicationUpdatePath(string bdipCode, int appVer1)
        {
            // appVer1 becomes a decimal folder name: for bdipCode "A" and appVer1 3 this gives
            // ApplicationPath, then the update folder, then A\3.
            return Path.Combine(ApplicationPath, ConstantDefine.Bdip自动更新文件_目录_Update2, bdipCode, appVer1.ToString());
        }

        /// <summary>
        /// 本地更新索引 Update\{bdipCode}\{appVer1}\index.list
        /// </summary>
        public static string GetApplicationUpdateIndexList(string bdipCode, int appVer1)
        {
            return Path.Combine(GetApplicationUpdatePath(bdipCode, appVer1), ConstantDefine.Bdip自动更新文件_文件名_服务端更新列表名);
        }

        /// <summary>
        /// 更新包下载目录 Update\{bdipCode}\{appVer1}\{appVer2}
        /// </summary>
        public static string GetApplicationUpdateDownloadFilePath(string bdipCode, int appVer1, int appVer2)
        {
            // Continuing the example, appVer2 5 gives the folder ending in A\3\5.
            return Path.Combine(GetApplicationUpdatePath(bdipCode, appVer1), appVer2.ToString());
        }

        /// <summary>
        /// 更新包文件 Update\{bdipCode}\{appVer1}\{appVer2}\{id}.zip
        /// </summary>
        public static string GetApplicationUpdateDownloadFileName(string bdipCode, int appVer1, int appVer2, string id)
        {
            // With id "p1" the package path ends in A\3\5\p1.zip.
            return Path.Combine(GetApplicationUpdateDownloadFilePath(bdipCode, appVer1, appVer2), id + ".zip");
        }

        /// <summary>
        /// 启动第一步：读取配置（代理设置、配置索引、当前平台的配置；本地没有的向配置服务器取）到AppData
        /// </summary>
        public static void Step1_Init(object sender)
        {
            // The proxy settings are set first, before any configuration is loaded.
            AppData.ProxySetInfo = ConfigurationService.Instance.LoadProxySet();

            ConfigurationEntity index = ConfigurationService.Instance.LoadConfiguration(true);
            // A null or empty index leaves the configuration fields of AppData untouched; the
            // steps after this block still run.
            if (index != null && index.Items.Count > 0)
            {
                // The code is chosen in order: the current BdipCode if the index has it; otherwise
                // the first code in InitBdipCodeList (or in the index keys when that list is null)
                // that the index has; otherwise the first index key. Example: BdipCode "B" not in
                // the index, list ["X","C"], index keys C and D gives "C".
                string bdipCode = !string.IsNullOrEmpty(AppData.BdipCode) && index.Items.ContainsKey(AppData.BdipCode)
                    ? AppData.BdipCode
                    : (AppData.InitBdipCodeList ?? index.Items.Keys.ToList()).FirstOrDefault(index.Items.ContainsKey) ?? index.Items.Keys.First();
                // If loading the item for that code yields null, the entry already held in the
                // index is used instead.
                ConfigurationItemEntity item = ConfigurationService.Instance.LoadConfigurationItem(bdipCode, true) ?? index.Items[bdipCode];
                AppData.InitByConfigurationItem(item);
            }

            // 云转换的转换程序（Revit/Navisworks命令行）
            AppData.ModelTransEntityData = ModelTransService.Instance.BuildModeTransEntity(SystemUtil.GetForgeEngineRvtCLIPath(), SystemUtil.GetForgeEngineNwCLIPath(), null, null);

            // A client number is made only once; if generating it throws, the error is logged,
            // ClientNo stays empty and startup carries on.
            if (string.IsNullOrEmpty(AppData.ClientNo))
            {
                try
                {
                    AppData.ClientNo = StringUtil.GenerateClientNo();
                }
                catch (Exception ex)
                {
                    LogService.Log("GenerateClientNo: " + ex.Message);
                }
            }
        }
    }
}
