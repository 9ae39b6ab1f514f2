/*
 * Writes and removes Windows registry entries used by install and uninstall: a URL protocol under
 * HKEY_CLASSES_ROOT, a versioned Uninstall entry under HKEY_LOCAL_MACHINE, a Run value for
 * startup, and generic create, update, delete and lookup helpers. The registration methods add
 * their key names to an InstallfileListEntity. CleanInstallRetistInfo later deletes exactly the
 * names recorded there, under the same roots and paths, so both sides must build names the same
 * way. SaveSubKeyValue and ReadSubKeyValue keep values in cache files instead of the registry.
 * Registry views are chosen from Environment.Is64BitOperatingSystem.
 */
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using Microsoft.Win32;
using System;
using System.IO;

namespace ZenlaVia.Core.Utils
{
    public class RegistryKeyUtil
    {
        /// <summary>
        /// 在HKEY_LOCAL_MACHINE注册表 创建注册表 路径+添加值
        /// </summary>
        /// <param name="subKey">路径</param>
        /// <param name="subKeyName">项名</param>
        /// <param name="subKeyValue">项值</param>
        public static bool CreateLocalMachineSubKey(string subKey, string subKeyName, string subKeyValue)
        {
            return CreateSubKey(Registry.LocalMachine, subKey, subKeyName, subKeyValue);
        }

        /// <summary>
        /// 创建注册表 路径+添加值
        /// </summary>
        /// <param name="subKey">路径</param>
        /// <param name="subKeyName">项名</param>
        /// <param name="subKeyValue">项值</param>
        public static bool CreateSubKey(RegistryKey nodeKey, string subKey, string subKeyName, string subKeyValue)
        {
            // The full subKey path is created if missing, or opened if it exists, but the returned
            // key is not used. The value is written by reopening the path in UpdateSubKeyValue. An
            // empty name or null value returns false, even though the key now exists.
            RegistryKey key = nodeKey.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree);
            if (!string.IsNullOrEmpty(subKeyName) && subKeyValue != null)
            {
                return UpdateSubKeyValue(nodeKey, subKey, subKeyName, subKeyValue);
            }
            return false;
        }

        /// <summary>
        /// 修改注册表项值
        /// </summary>
        /// <param name="subKeyName"></param>
        /// <param name="subKeyValue"></param>
        public static bool UpdateSubKeyValue(RegistryKey nodeKey, string subKey, string subKeyName, string subKeyValue)
        {
            try
            {
                // A missing subKey makes OpenSubKey return null. SetValue then throws, which is
                // caught and logged, and the method returns false. On success the nodeKey argument
                // is closed, so callers should not reuse it afterwards.
                RegistryKey key = nodeKey.OpenSubKey(subKey, true);
                key.SetValue(subKeyName, subKeyValue);
                nodeKey.Close();
                return true;
            }
            catch (Exception ex)
            {
                LogService.Log(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// 保存注册表项值
        /// </summary>
        /// <param name="subKeyName"></param>
        /// <param name="subKeyValue"></param>
        public static bool SaveSubKeyValue(RegistryKey nodeKey, string subKey, string subKeyName, string subKeyValue)
        {
            // Despite the name, the value goes to
            // "<PragramData_RenreVia>\Cache\<subKeyName>.cache" and the registry is not touched.
            // ReadSubKeyValue must build the same path.
            string fileCachePath = Path.Combine(DriverUtil.PragramData_RenreVia, "Cache", subKeyName+".cache");
            FileAccessHelper.CreateFileDirectory( fileCachePath);
            FileAccessHelper.WriteTxtFile(subKeyValue, fileCachePath);
            return true;
        }

        /// <summary>
        /// 获取注册表项值
        /// </summary>
        /// <param name="subKeyName"></param>
        /// <returns></returns>
        public static string ReadSubKeyValue(RegistryKey nodeKey, string subKey, string subKeyName)
        {
            // nodeKey and subKey are ignored. The file path must match the one SaveSubKeyValue
            // writes, so both read the same cache file for a given subKeyName.
            string fileCachePath = Path.Combine(DriverUtil.PragramData_RenreVia, "Cache", subKeyName + ".cache");
            string content = FileAccessHelper.ReaderTxtFile(fileCachePath);
            return content;
        }

        /// <summary>
        /// 代理设置文件
        /// </summary>
        public static string GetProxySetConfPath()
        {
            return WpfApplicationHelper.GetProxySetConfPath();
        }

        /// <summary>
        /// 删除注册表
        /// </summary>
        ///  <param name="subKey">假如 要删除HKEY_LOCAL_MACHINE\SYSTEM\ControlSet001\Control\Class\{4d36e967-e325-11ce-bfc1-08002be10318}\0000\DPMatrix
        ///  那么传递的路径是：  SYSTEM\ControlSet001\Control\Class\{4d36e967-e325-11ce-bfc1-08002be10318}\0000\
        /// </param>
        ///  <param name="subKeyName">要删除的键名</param>
        /// <returns></returns>
        public static bool DeleteSubKeyValue(RegistryKey nodeKey, string subKey, string subKeyName)
        {
            RegistryKey key = null;
            try
            {
                // A missing subKey gives null, and a missing value makes DeleteValue throw. Both
                // are logged and return false. The finally block closes the opened key on every
                // path.
                key = nodeKey.OpenSubKey(subKey, true);
                key.DeleteValue(subKeyName);
                return true;
            }
            catch (Exception ex)
            {
                LogService.Log(ex.Message);
                return false;
            }
            finally
            {
                if (key!=null)
                    key.Close();
            }
        }

        /// <summary>
        ///  键名存在返回ture
        /// </summary>
        /// <param name="subKey"></param>
        /// <param name="subKeyName"></param>
        /// <returns></returns>
        public static bool IsRegeditItemExist(RegistryKey nodeKey, string subKey, string subKeyName)
        {
            string[] subkeyNames ;
            // Opened read-only; a missing path returns false without closing nodeKey. The search
            // looks at subkey names, not value names, and compares them ordinally with case
            // sensitivity, so "Foo" does not match "foo". Both later paths close nodeKey.
            RegistryKey key = nodeKey.OpenSubKey(subKey);
            if (key == null)
                return false;
            subkeyNames = key.GetSubKeyNames();
            foreach (string keyName in subkeyNames)
            {
                if (keyName == subKeyName)
                {
                    nodeKey.Close();
                    return true;
                }
            }
            nodeKey.Close();
            return false;
        }

        /// <summary>
        /// 注册 Windows 自定义协议
        /// </summary>
        public static void RegisteWindowsSelfProtocal(InstallfileListEntity installfileListEntity)
        {
            // On a 64-bit OS, the 64-bit view of HKEY_CLASSES_ROOT is used even from a 32-bit
            // process.
            RegistryKey nodeKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, (Environment.Is64BitOperatingSystem ? RegistryView.Registry64 : RegistryView.Registry32));

            RegistryKey nodeSoftware = nodeKey;
            // CreateSubKey opens the key if it already exists, so a second call rewrites the same
            // values. The layout is the protocol key with a default value and "URL Protocol", then
            // shell\open\command.
            RegistryKey nodeKeyCompany = nodeSoftware.CreateSubKey(InstallInfoDefine.自定义协议_子项_RenreVia);
            nodeKeyCompany.SetValue(null, InstallInfoDefine.自定义协议_属性_RenreVia);
            nodeKeyCompany.SetValue("URL Protocol", InstallInfoDefine.自定义协议_属性_RenreVia);
            RegistryKey nodeShell = nodeKeyCompany.CreateSubKey("shell");
            RegistryKey nodeOpen = nodeShell.CreateSubKey("open");
            RegistryKey nodeCommand = nodeOpen.CreateSubKey("command");
            // Windows runs the command with the launching URL in place of %1. With an exe at
            // C:\App\a.exe, the command is "C:\App\a.exe" "%1", so the URL arrives as one quoted
            // argument.
            string runPath = "\"" + WpfApplicationHelper.ApplicationRunPath + "\" \"%1\"";
            nodeCommand.SetValue(null, runPath);

            if (installfileListEntity != null)
            {
                // Recording the key name lets CleanInstallRetistInfo delete the whole tree on
                // uninstall.
                installfileListEntity.RegeditClassesRoot.Add(InstallInfoDefine.自定义协议_子项_RenreVia);
            }
        }

        /// <summary>
        /// 注册 Windows 自定义协议
        /// </summary>
        public static void RegisteWindowsSelfProtocal2(InstallfileListEntity installfileListEntity,string runExePath=null)
        {
            RegistryKey nodeKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, (Environment.Is64BitOperatingSystem ? RegistryView.Registry64 : RegistryView.Registry32));

            RegistryKey nodeSoftware = nodeKey;
            var subKey = InstallInfoDefine.自定义协议_子项_RenreVia;
            try
            {
                // DeleteSubKey removes only a key with no subkeys. A missing key, or one that
                // still has shell beneath it, throws, and that is ignored. The values below are
                // then rewritten in place.
                nodeSoftware.DeleteSubKey(subKey);
            }
            catch (Exception)
            {
            }
            RegistryKey nodeKeyCompany = nodeSoftware.CreateSubKey(subKey);
            nodeKeyCompany.SetValue(null, InstallInfoDefine.自定义协议_属性_RenreVia);
            // Unlike RegisteWindowsSelfProtocal, the "URL Protocol" value comes from its own
            // constant.
            nodeKeyCompany.SetValue("URL Protocol", InstallInfoDefine.自定义协议_URLProtocol_RenreVia);
            RegistryKey nodeShell = nodeKeyCompany.CreateSubKey("shell");
            RegistryKey nodeOpen = nodeShell.CreateSubKey("open");
            RegistryKey nodeCommand = nodeOpen.CreateSubKey("command");
            // A null or empty runExePath falls back to the running application's path.
            runExePath = string.IsNullOrEmpty(runExePath) ? WpfApplicationHelper.ApplicationRunPath : runExePath;
            string runPath = "\"" + runExePath + "\" \"%1\"";
            nodeCommand.SetValue(null, runPath);

            if (installfileListEntity != null)
            {
                installfileListEntity.RegeditClassesRoot.Add(InstallInfoDefine.自定义协议_子项_RenreVia);
            }
        }

        /// <summary>
        /// 注册 Windows卸载项
        /// </summary>
        /// <param name="version">版本号</param>
        public static void RegisteUninstallInfo(string version, string installLoaction, string uninstallExePath, string installFileList, InstallfileListEntity installfileListEntity, string displayName = "RenreVia", string companyName = "示例软件有限公司", string companyUrl = "http://www.vendor.example")
        {
            RegistryKey nodeKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, (Environment.Is64BitOperatingSystem ? RegistryView.Registry64 : RegistryView.Registry32));
            // The Uninstall path is opened explicitly: Wow6432Node on a 64-bit system, the native
            // path on a 32-bit one. A missing key gives null here, and a process without write
            // rights throws; neither is caught.
            RegistryKey nodeKeySoftware = nodeKey.OpenSubKey(UninstallKeyPath(), true);

            // The key name is the protocol key name, a space and the version, so each version has
            // its own Uninstall entry. Reinstalling the same version replaces it.
            string keyCompanyName= InstallInfoDefine.自定义协议_子项_RenreVia + " " + version;
            try
            {
                nodeKeySoftware.DeleteSubKey(keyCompanyName);
            }
            catch (Exception )
            {
            }
            RegistryKey nodeKeyCompany = nodeKeySoftware.CreateSubKey(keyCompanyName);
            nodeKeyCompany.SetValue("Contact", companyName);
            nodeKeyCompany.SetValue("DisplayIcon", ("\"" + uninstallExePath + "\""));
            nodeKeyCompany.SetValue("DisplayName", displayName);
            nodeKeyCompany.SetValue("DisplayVersion", version);
            nodeKeyCompany.SetValue("HelpLink", companyUrl);
            nodeKeyCompany.SetValue("InstallLocation", installLoaction);
            // NoModify and NoRepair, set as DWORD 1, hide the Modify and Repair actions in the
            // installed-programs list.
            nodeKeyCompany.SetValue("NoModify", 1, RegistryValueKind.DWord);
            nodeKeyCompany.SetValue("NoRepair", 1, RegistryValueKind.DWord);
            nodeKeyCompany.SetValue("Publisher", companyName);
            nodeKeyCompany.SetValue("UninstallString", "\"" + uninstallExePath + "\"" + " \"/U:" + installFileList + "\"");
            nodeKeyCompany.SetValue("URLInfoAbout", companyUrl);
            if (installfileListEntity != null)
            {
                installfileListEntity.RegeditUninstall.Add(keyCompanyName);
            }
        }

        /// <summary>
        /// 清理安装的注册信息
        /// </summary>
        /// <param name="installfileListEntity"></param>
        /// <returns></returns>
        public static bool CleanInstallRetistInfo(InstallfileListEntity installfileListEntity)
        {
            InstallfileListEntity entity = installfileListEntity;
            // Null returns false. Otherwise the result is true even when deletions fail; each
            // failure is only logged.
            if (entity == null)
            {
                return false;
            }
            //------ 清理ClassesRoot注册项
            if (entity.RegeditClassesRoot.Count>0)
            {
                RegistryKey nodeKeyClassesRoot = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, (Environment.Is64BitOperatingSystem ? RegistryView.Registry64 : RegistryView.Registry32));
                foreach (var item in entity.RegeditClassesRoot)
                {
                    try
                    {
                        // DeleteSubKeyTree removes the protocol key together with its
                        // shell\open\command subkeys.
                        nodeKeyClassesRoot.DeleteSubKeyTree(item);
                    }
                    catch (Exception ex)
                    {
                        LogService.LogByName(ex.Message);
                    }
                }
            }

            //------ 清理Uninstall注册项
            if (entity.RegeditUninstall.Count > 0)
            {
                RegistryKey nodeKeyLocalMachine = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, (Environment.Is64BitOperatingSystem ? RegistryView.Registry64 : RegistryView.Registry32));
                // UninstallKeyPath is the same path RegisteUninstallInfo wrote to, so recorded
                // entries are looked up where they were created.
                RegistryKey nodeKeyUninstall = nodeKeyLocalMachine.OpenSubKey(UninstallKeyPath(), true);
                foreach (var item in entity.RegeditUninstall)
                {
                    try
                    {
                        // Uninstall entries hold values only, so a non-tree delete is enough. A
                        // name that is no longer there throws, which is logged.
                        nodeKeyUninstall.DeleteSubKey(item);
                    }
                    catch (Exception ex)
                    {
                        LogService.LogByName(ex.Message);
                    }
                }
            }
            return true;
        }

        public static string UninstallKeyPath()
        {
            // Even though the base key uses the 64-bit view on a 64-bit OS, the Wow6432Node path
            // is named explicitly, so entries always land in the 32-bit section there.
            return Environment.Is64BitOperatingSystem
                ? "SOFTWARE\\Wow6432Node\\Microsoft\\Windows\\CurrentVersion\\Uninstall"
                : "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Uninstall";
        }

        /// <summary>  
        /// 设置或取消开机自启动
        /// </summary>  
        /// <param name="isStart">当设置true时，指该文件开机时随系统一起开始运行</param>  
        /// <param name="exeName">运行的程序名称，和Main函数所在的类一致</param>  
        /// <param name="path">目录，应用程序所在路径，可通过Application.ExecutablePath获得</param>  
        public static bool SelfRunning(bool isStart, string exeName, string path)
        {
            try
            {
                 // Registry.LocalMachine uses the process's default view, so on 64-bit Windows a
                 // 32-bit process is redirected to the Wow6432Node copy of the Run key.
                 RegistryKey local = Microsoft.Win32.Registry.LocalMachine;
                 RegistryKey run = local.OpenSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Run", true);
                 if (run == null)
                 {
                     //KEY不存在
                     run = local.CreateSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Run");
                 }
                 if (isStart)
                 {
                     // The value name is exeName, and its data is path exactly as given, without
                     // added quotes.
                     run.SetValue(exeName, path);
                     run.Close();
                 }
                 else
                 {
                     string[] runs = run.GetValueNames();
                     foreach (string s in runs)
                     {
                         // Names are compared ignoring case. The delete uses exeName as passed in,
                         // which Windows resolves case-insensitively.
                         if (s.ToUpper() == exeName.ToUpper())
                         {
                             run.DeleteValue(exeName);
                             run.Close();
                         }
                     }
                 }
            }
            catch (Exception ex)
            {
                // Errors are shown in a message box, with the message as both title and text. The
                // method returns true either way, so the result does not signal success.
                MessageBoxHelper.ShowMessageBox( ex.Message, ex.Message);
            }
            return true;
        }
    }

}
