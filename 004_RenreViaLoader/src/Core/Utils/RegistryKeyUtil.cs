/*
 * Reads and writes the Windows registry entries an installer needs: a custom URL protocol under
 * HKEY_CLASSES_ROOT, and program entries under the LocalMachine uninstall key. The protocol,
 * uninstall and cleanup methods each open the base hive in the view that matches the operating
 * system's bitness before acting. The registration methods can record the keys they create in an
 * InstallfileListEntity, and CleanInstallRetistInfo later walks that record to remove exactly
 * those keys. CleanInstallRetistInfoAll instead removes keys by name and prefix, with no record
 * needed. ReadInstallRenreVias turns prefix-matched uninstall entries into BdipInstallInfoEntity
 * objects, and ReadInstallRenreViaOne and ReadInstallRenreViaTwo each pick the last entry that
 * passes an installer-version check.
 */
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Principal;

namespace RenreViaLoader.Core.Utils
{
    /// <summary>
    /// Every member is static and the class keeps no fields, so the methods share nothing but the
    /// registry and the cache folder.
    /// </summary>
    public class RegistryKeyUtil
    {
        /// <summary>
        /// 创建注册表目录节点
        /// </summary>
        /// <param name="subKey"></param>
        /// <param name="subKeyName"></param>
        /// <param name="subKeyValue"></param>
        /// <returns></returns>
        public static bool CreateLocalMachineSubKey(string subKey, string subKeyName, string subKeyValue)
        {
            // Shortcut over CreateSubKey with HKEY_LOCAL_MACHINE as the base key, so writing
            // normally needs administrator rights.
            return CreateSubKey(Registry.LocalMachine, subKey, subKeyName, subKeyValue);
        }

        /// <summary>
        /// 创建注册表中名值对节点
        /// </summary>
        /// <param name="subKey"></param>
        /// <param name="subKeyName"></param>
        /// <param name="subKeyValue"></param>
        /// <returns></returns>
        public static bool CreateSubKey(RegistryKey nodeKey, string subKey, string subKeyName, string subKeyValue)
        {
            // CreateSubKey opens the key if it exists or creates the whole path if not; the
            // returned handle is not used again, because the value is written through a fresh open
            // in UpdateSubKeyValue.
            RegistryKey registryKey = nodeKey.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree);
            // The result is true only when a name and a non-null value are supplied and the write
            // succeeds; with no name, the key is still created but false is returned.
            if (!string.IsNullOrEmpty(subKeyName) && subKeyValue != null)
            {
                return UpdateSubKeyValue(nodeKey, subKey, subKeyName, subKeyValue);
            }

            return false;
        }

        /// <summary>
        /// 更新注册表中名值对节点值
        /// </summary>
        /// <param name="nodeKey"></param>
        /// <param name="subKey"></param>
        /// <param name="subKeyName"></param>
        /// <param name="subKeyValue"></param>
        /// <returns></returns>
        public static bool UpdateSubKeyValue(RegistryKey nodeKey, string subKey, string subKeyName, string subKeyValue)
        {
            try {
                // Opens the key for writing; if the key does not exist, OpenSubKey returns null
                // and the SetValue call throws, which the catch turns into a logged false.
                RegistryKey registryKey = nodeKey.OpenSubKey(subKey, true);
                // A string is stored as a REG_SZ value, replacing any earlier value of the same
                // name.
                registryKey.SetValue(subKeyName, subKeyValue);
                nodeKey.Close();
                return true;
            } catch (Exception e) {

                LogService.Log(e.Message);
                return false;
            }
        }
        
        /// <summary>
        /// 文件记录注册表中名值对节点值
        /// </summary>
        /// <param name="nodeKey"></param>
        /// <param name="subKey"></param>
        /// <param name="subKeyName"></param>
        /// <param name="subKeyValue"></param>
        /// <returns></returns>
        public static bool SaveSubKeyValue(RegistryKey nodeKey, string subKey, string subKeyName, string subKeyValue)
        {
            // The value is kept in a file named after subKeyName under the Cache folder of the
            // program data directory, and nodeKey and subKey play no part. Two keys that share a
            // value name therefore share one file; for example, the name "abc" maps to
            // Cache\abc.cache.
            string filePath = Path.Combine(DriverUtil.PragramData_RenreVia, "Cache", subKeyName + ".cache");
            FileAccessHelper.CreateFileDirectory(filePath);
            FileAccessHelper.WriteTxtFile(subKeyValue, filePath);
            return true;
        }
        
        /// <summary>
        /// 文件记录注册表中名值对节点值
        /// </summary>
        /// <param name="nodeKey"></param>
        /// <param name="subKey"></param>
        /// <param name="subKeyName"></param>
        /// <param name="subKeyValue"></param>
        /// <returns></returns>
        public static string ReadSubKeyValue(RegistryKey nodeKey, string subKey, string subKeyName)
        {
            // Reads back the file that SaveSubKeyValue writes for the same subKeyName; both
            // methods build the path the same way, so they must change together.
            string filePath = Path.Combine(DriverUtil.PragramData_RenreVia, "Cache", subKeyName + ".cache");
            string value = FileAccessHelper.ReaderTxtFile(filePath);
            return value;
        }

        /// <summary>
        /// 删除注册表中名值对节点
        /// </summary>
        /// <param name="nodeKey"></param>
        /// <param name="subKey"></param>
        /// <param name="subKeyName"></param>
        /// <param name="subKeyValue"></param>
        /// <returns></returns>
        public static bool DeleteSubKeyValue(RegistryKey nodeKey, string subKey, string subKeyName)
        {
            RegistryKey registryKey = null;
            try
            {
                // The finally block closes this key whether the delete succeeds or throws; a
                // missing key or a missing value raises an exception, which is logged and reported
                // as false.
                registryKey = nodeKey.OpenSubKey(subKey, true);
                registryKey.DeleteValue(subKeyName);
                return true;
            }
            catch (Exception e)
            {
                LogService.Log(e.Message);
                return false;
            }
            finally
            {
                if(registryKey != null)
                    registryKey.Close();
            }
        }

        /// <summary>
        /// 检查注册表中是否存在记录
        /// </summary>
        /// <param name="subKey"></param>
        /// <param name="subKeyName"></param>
        /// <returns></returns>
        public static bool IsRegeditItemExist(RegistryKey nodeKey, string subKey, string subKeyName)
        {
            // Opened read-only; a missing key gives null and so a false result.
            RegistryKey registryKey = nodeKey.OpenSubKey(subKey);
            if (registryKey == null)
                return false;
            else
            {
                // The check compares subKeyName against child key names, not value names, using
                // case-sensitive string equality, so "Abc" does not match "abc".
                string[] subKeyNames = registryKey.GetSubKeyNames();     //取得该项下所有子项的名称的序列，并传递给预定的数组
                foreach (var n in subKeyNames)
                {
                    if (n == subKeyName)
                    {
                        nodeKey.Close();
                        return true;
                    }
                }
                nodeKey.Close();
                return false;
            }
        }
        
        /// <summary>
        /// 注册Windows客户端自定义协议
        /// </summary>
        /// <returns></returns>
        public static void RegisteWindowsSelfProtocal(InstallfileListEntity installfileListEntity)
        {
            RegistryKey rootKey;
            // Because the view follows the OS bitness, a 32-bit process on 64-bit Windows still
            // writes the 64-bit view instead of being redirected.
            if (Environment.Is64BitOperatingSystem)
            {
                rootKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry64);
            }
            else
            {
                rootKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry32);
            }
            RegistryKey tempRegistryKey_try = rootKey;
            // CreateSubKey opens an existing key rather than failing, so running this again
            // overwrites the values in place.
            RegistryKey subkey = tempRegistryKey_try.CreateSubKey(InstallInfoDefine.自定义协议_子项_RenreVia);
            subkey.SetValue(null, InstallInfoDefine.自定义协议_属性_RenreVia);
            // A value named URL Protocol is what marks the key to the shell as a URL scheme
            // handler.
            subkey.SetValue("URL Protocol", InstallInfoDefine.自定义协议_属性_RenreVia);
            RegistryKey TempSubkey = subkey.CreateSubKey("shell");
            RegistryKey TempSubkey_open = TempSubkey.CreateSubKey("open");
            RegistryKey command = TempSubkey_open.CreateSubKey("command");
            // Builds the launch command from the quoted executable path followed by "%1", which
            // the shell replaces with the invoked URL. For example, C:\App\x.exe is stored as
            // "C:\App\x.exe" "%1".
            string commondStr =  "\"" + WpfApplicationHelper.ApplicationRunPath + "\" \"%1\"";
            command.SetValue(null, commondStr);
            if (installfileListEntity != null)
            {
                // Records the protocol key name so that CleanInstallRetistInfo can later delete it
                // with DeleteSubKeyTree.
                installfileListEntity.RegeditClassesRoot.Add(InstallInfoDefine.自定义协议_子项_RenreVia);
            }
        }

        /// <summary>
        /// Performs the same registration as RegisteWindowsSelfProtocal, but first tries to remove
        /// the existing key, writes a different URL Protocol value and can point the command at
        /// another executable.
        /// </summary>
        public static void RegisteWindowsSelfProtocal2(InstallfileListEntity installfileListEntity, string runExePath = null)
        {
            RegistryKey rootKey;
            if (Environment.Is64BitOperatingSystem)
            {
                rootKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry64);
            }
            else
            {
                rootKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry32);
            }
            RegistryKey tempRegistryKey_try = rootKey;
            string subKeyName = InstallInfoDefine.自定义协议_子项_RenreVia;
            try
            {
                // Any exception from the delete, such as a missing key, is swallowed so that
                // creation still runs.
                tempRegistryKey_try.DeleteSubKey(subKeyName);
            }
            catch (Exception e) { }
            RegistryKey subkey = tempRegistryKey_try.CreateSubKey(subKeyName);
            subkey.SetValue(null, InstallInfoDefine.自定义协议_属性_RenreVia);
            subkey.SetValue("URL Protocol", InstallInfoDefine.自定义协议_URLProtocol_RenreVia);
            RegistryKey TempSubkey = subkey.CreateSubKey("shell");
            RegistryKey TempSubkey_open = TempSubkey.CreateSubKey("open");
            RegistryKey command = TempSubkey_open.CreateSubKey("command");
            // A null or empty runExePath falls back to the path of the running executable.
            runExePath = string.IsNullOrEmpty(runExePath) ? WpfApplicationHelper.ApplicationRunPath : runExePath;
            string commondStr = "\"" + runExePath + "\" \"%1\"";
            command.SetValue(null, commondStr);
            if (installfileListEntity != null)
            {
                installfileListEntity.RegeditClassesRoot.Add(InstallInfoDefine.自定义协议_子项_RenreVia);
            }
        }

        /// <summary>
        /// 注册Windows安装和卸载程序信息
        /// </summary>
        /// <param name="bdipInstallInfoEntity"></param>
        public static void RegisteUninstallInfo(BdipInstallInfoEntity bdipInstallInfoEntity)
        {
            RegistryKey rootKey;
            if (Environment.Is64BitOperatingSystem)
            {
                rootKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);
            }
            else
            {
                rootKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32);
            }
            // The uninstall root is the Wow6432Node path on a 64-bit system, even when the 64-bit
            // view is open, and the native path on a 32-bit system; a null result here will throw
            // on the delete and create that follow.
            RegistryKey tempRegistryKey_try = rootKey.OpenSubKey(ZenlaVia.Core.Utils.RegistryKeyUtil.UninstallKeyPath(), true);
            // The node name becomes the child key under the uninstall root; any earlier child with
            // that name is deleted first, and the exception raised for a missing one is ignored.
            string subKeyName = bdipInstallInfoEntity.RegistryKeyNodeName;
            try
            {
                tempRegistryKey_try.DeleteSubKey(subKeyName);
            }
            catch (Exception e) { }
            RegistryKey subkey = tempRegistryKey_try.CreateSubKey(subKeyName);
            // SetValue throws on a null value, so each property written below must be non-null; an
            // exception here also stops every write after it.
            subkey.SetValue("Contact", bdipInstallInfoEntity.Contact);
            subkey.SetValue("DisplayIcon", bdipInstallInfoEntity.DisplayIcon);
            subkey.SetValue("DisplayName", bdipInstallInfoEntity.DisplayName);
            subkey.SetValue("DisplayVersion", bdipInstallInfoEntity.DisplayVersion);
            subkey.SetValue("HelpLink", bdipInstallInfoEntity.HelpLink);
            subkey.SetValue("InstallLocation", bdipInstallInfoEntity.InstallLocation);
            subkey.SetValue("NoModify", bdipInstallInfoEntity.NoModify);
            subkey.SetValue("NoRepair", bdipInstallInfoEntity.NoRepair);
            subkey.SetValue("Publisher", bdipInstallInfoEntity.Publisher);
            subkey.SetValue("UninstallString", bdipInstallInfoEntity.UninstallString);
            subkey.SetValue("URLInfoAbout", bdipInstallInfoEntity.URLInfoAbout);
            subkey.SetValue("InstallerVersion", bdipInstallInfoEntity.InstallerVersion);
        }

        /// <summary>
        /// 清理所有安装信息
        /// </summary>
        /// <returns></returns>
        public static bool CleanInstallRetistInfoAll()
        {
            RegistryKey rootKey;
            if (Environment.Is64BitOperatingSystem)
            {
                rootKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry64);
            }
            else
            {
                rootKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry32);
            }
            // Scans every top-level HKEY_CLASSES_ROOT name and compares in lowercase, so the
            // protocol key is found whatever casing it was stored with.
            var subKeyNames = rootKey.GetSubKeyNames();
            // Set to true as soon as any delete in either phase completes; it stays false when
            // nothing matched or every delete threw.
            bool deleteOK = false;
            string installKeyId_RenreVia = InstallInfoDefine.自定义协议_子项_RenreVia.ToLower();
            foreach (var keyName_raw in subKeyNames)
            {
                try
                {
                    string keyName = keyName_raw.ToLower();
                    if (keyName == installKeyId_RenreVia)
                    {
                        // DeleteSubKeyTree removes the protocol key together with its
                        // shell\open\command children.
                        rootKey.DeleteSubKeyTree(keyName_raw);
                        deleteOK = true;
                    }
                }
                catch (Exception e)
                {
                    // A failure is logged and the scan moves on to the next name.
                    LogService.LogByName(e.Message);
                }
            }

            RegistryKey rootKey1;
            if (Environment.Is64BitOperatingSystem)
            {
                rootKey1 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);
            }
            else
            {
                rootKey1 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32);
            }
            // This open is outside any try, so if the uninstall key cannot be opened or listed,
            // the method throws instead of returning.
            RegistryKey tempRegistryKey_try1 = rootKey1.OpenSubKey(ZenlaVia.Core.Utils.RegistryKeyUtil.UninstallKeyPath(), true);
            var subKeyNames1 = tempRegistryKey_try1.GetSubKeyNames();
            string menuNameOne = InstallInfoDefine.menuNameOne.ToLower();
            string menuNameTwo = InstallInfoDefine.menuNameTwo.ToLower();
            foreach (var keyName_raw in subKeyNames1)
            {
                try
                {
                    string keyName = keyName_raw.ToLower();
                    // Matches by prefix on lowercased names. For example, if a menu name
                    // lowercases to "abc", the entries "abc", "ABC 2" and "abcdef" all qualify.
                    if (keyName.StartsWith(menuNameOne) || keyName.StartsWith(menuNameTwo))
                    {
                        // Unlike DeleteSubKeyTree, DeleteSubKey throws if the entry has child
                        // keys; such an entry is logged and left in place.
                        tempRegistryKey_try1.DeleteSubKey(keyName_raw);
                        deleteOK = true;
                    }
                }
                catch (Exception e)
                {
                    LogService.LogByName(e.Message);
                }
            }

            return deleteOK;
        }

        /// <summary>
        /// 清理安装信息
        /// </summary>
        /// <param name="installfileListEntity"></param>
        /// <returns></returns>
        public static bool CleanInstallRetistInfo(InstallfileListEntity installfileListEntity)
        {
            // A null record means nothing was tracked and returns false; otherwise the result is
            // true even if some deletes failed.
            if (installfileListEntity == null)
            {
                return false;
            }

            // Each recorded path is taken relative to HKEY_CLASSES_ROOT and removed with its whole
            // subtree; failures are logged per path, so the remaining paths still run.
            if (installfileListEntity.RegeditClassesRoot.Count > 0)
            {
                RegistryKey rootKey;
                if (Environment.Is64BitOperatingSystem)
                {
                    rootKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry64);
                }
                else
                {
                    rootKey = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry32);
                }
                foreach (var subKeyPath in installfileListEntity.RegeditClassesRoot)
                {
                    try
                    {
                        rootKey.DeleteSubKeyTree(subKeyPath);
                    }
                    catch (Exception e)
                    {
                        LogService.LogByName(e.Message);
                    }
                }
            }

            // The hive is reopened here because each branch works from its own base key.
            if (installfileListEntity.RegeditUninstall.Count > 0)
            {
                RegistryKey rootKey;
                if (Environment.Is64BitOperatingSystem)
                {
                    rootKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);
                }
                else
                {
                    rootKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32);
                }
                // Opened writable, as the deletes below need; if this returns null, every delete
                // throws inside its try and is logged.
                RegistryKey tempRegistryKey_try = rootKey.OpenSubKey(ZenlaVia.Core.Utils.RegistryKeyUtil.UninstallKeyPath(), true);
                foreach (var subKeyPath in installfileListEntity.RegeditUninstall)
                {
                    try
                    {
                        // Names in RegeditUninstall are taken relative to the uninstall key,
                        // the same root RegisteUninstallInfo writes to.
                        tempRegistryKey_try.DeleteSubKey(subKeyPath);
                    }
                    catch (Exception e)
                    {
                        LogService.LogByName(e.Message);
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// 读取Windows Register 已安装（）
        /// </summary>
        /// <returns></returns>
        public static List<BdipInstallInfoEntity> ReadInstallRenreVias()
        {
            // Starts empty and is returned even when no entry matches, so callers get an empty
            // list rather than null unless an exception escapes.
            List<BdipInstallInfoEntity> retList = new List<BdipInstallInfoEntity>();
            RegistryKey rootKey;
            if (Environment.Is64BitOperatingSystem)
            {
                rootKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);
            }
            else
            {
                rootKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32);
            }
            // Opened read-only because this method only reads; the open and the name listing sit
            // outside the try, so failures there reach the caller.
            RegistryKey tempRegistryKey_try = rootKey.OpenSubKey(ZenlaVia.Core.Utils.RegistryKeyUtil.UninstallKeyPath(), false);
            var subKeyNames1 = tempRegistryKey_try.GetSubKeyNames();
            string menuNameOne = InstallInfoDefine.menuNameOne.ToLower();
            string menuNameTwo = InstallInfoDefine.menuNameTwo.ToLower();
            List<string> needDeleteItem = new List<string>();
            foreach (var keyName_raw in subKeyNames1)
            {
                try
                {
                    string keyName = keyName_raw.ToLower();
                    // Uses the same prefix rule as CleanInstallRetistInfoAll, so the entries
                    // listed here are the ones that method would delete.
                    if (keyName.StartsWith(menuNameOne) || keyName.StartsWith(menuNameTwo))
                    {
                        // A failure on one entry, such as a child that cannot be opened, is logged
                        // and only that entry is skipped.
                        RegistryKey tempItemRegistryKey = tempRegistryKey_try.OpenSubKey(keyName_raw);
                        BdipInstallInfoEntity tempInstallInfoEntity = new BdipInstallInfoEntity();
                        tempInstallInfoEntity.RegistryKeyNodeName = keyName_raw;
                        // Each value is read twice, once for the null test and once for the text.
                        // A missing value becomes an empty string, and a non-string value is
                        // converted with ToString, so a DWORD 1 reads as "1".
                        tempInstallInfoEntity.InstallLocation = tempItemRegistryKey.GetValue("InstallLocation") == null ? string.Empty : tempItemRegistryKey.GetValue("InstallLocation").ToString();
                        tempInstallInfoEntity.UninstallString = tempItemRegistryKey.GetValue("UninstallString") == null ? string.Empty : tempItemRegistryKey.GetValue("UninstallString").ToString();
                        tempInstallInfoEntity.DisplayVersion = tempItemRegistryKey.GetValue("DisplayVersion") == null ? string.Empty : tempItemRegistryKey.GetValue("DisplayVersion").ToString();
                        tempInstallInfoEntity.DisplayName = tempItemRegistryKey.GetValue("DisplayName") == null ? string.Empty : tempItemRegistryKey.GetValue("DisplayName").ToString();
                        tempInstallInfoEntity.DisplayIcon = tempItemRegistryKey.GetValue("DisplayIcon") == null ? string.Empty : tempItemRegistryKey.GetValue("DisplayIcon").ToString();
                        tempInstallInfoEntity.HelpLink = tempItemRegistryKey.GetValue("HelpLink") == null ? string.Empty : tempItemRegistryKey.GetValue("HelpLink").ToString();
                        tempInstallInfoEntity.URLInfoAbout = tempItemRegistryKey.GetValue("URLInfoAbout") == null ? string.Empty : tempItemRegistryKey.GetValue("URLInfoAbout").ToString();
                        // RegisteUninstallInfo does not write UninstallExePath, CompanyName or
                        // CompanyUrl, so these read back empty for entries it created.
                        tempInstallInfoEntity.UninstallExePath = tempItemRegistryKey.GetValue("UninstallExePath") == null ? string.Empty : tempItemRegistryKey.GetValue("UninstallExePath").ToString();
                        tempInstallInfoEntity.CompanyName = tempItemRegistryKey.GetValue("CompanyName") == null ? string.Empty : tempItemRegistryKey.GetValue("CompanyName").ToString();
                        tempInstallInfoEntity.CompanyUrl = tempItemRegistryKey.GetValue("CompanyUrl") == null ? string.Empty : tempItemRegistryKey.GetValue("CompanyUrl").ToString();
                        tempInstallInfoEntity.InstallerVersion = tempItemRegistryKey.GetValue("InstallerVersion") == null ? string.Empty : tempItemRegistryKey.GetValue("InstallerVersion").ToString();
                        retList.Add(tempInstallInfoEntity);
                    }
                }
                catch (Exception e)
                {
                    LogService.LogByName(e.Message);
                }
            }

            return retList;
        }

        /// <summary>
        /// 读取Windows Register 已安装Bdip1（）
        /// </summary>
        /// <returns></returns>
        public static BdipInstallInfoEntity ReadInstallRenreViaOne()
        {
            // Performs a fresh registry read on every call; nothing is cached.
            List<BdipInstallInfoEntity> bdipInstallInfoEntities = ReadInstallRenreVias();
            BdipInstallInfoEntity bdipInstallInfoOne = null;

            if (bdipInstallInfoEntities != null && bdipInstallInfoEntities.Count > 0)
            {
                // LastOrDefault keeps the last entry, in registry enumeration order, whose
                // installer-version check passes, and yields null when none does.
                bdipInstallInfoOne = bdipInstallInfoEntities.LastOrDefault<BdipInstallInfoEntity>(c => c.ReadIsInstallerVersionOne());
            }
            return bdipInstallInfoOne;
        }

        /// <summary>
        /// 读取Windows Register 已安装Bdip2（局域网）
        /// </summary>
        /// <returns></returns>
        public static BdipInstallInfoEntity ReadInstallRenreViaTwo()
        {
            // Repeats the full registry read rather than sharing a result with
            // ReadInstallRenreViaOne.
            List<BdipInstallInfoEntity> bdipInstallInfoEntities = ReadInstallRenreVias();
            BdipInstallInfoEntity bdipInstallInfoOne = null;

            if (bdipInstallInfoEntities != null && bdipInstallInfoEntities.Count > 0)
            {
                // The same rule applies as in ReadInstallRenreViaOne, using the second
                // installer-version check.
                bdipInstallInfoOne = bdipInstallInfoEntities.LastOrDefault<BdipInstallInfoEntity>(c => c.ReadIsInstallerVersionTwo());
            }
            return bdipInstallInfoOne;
        }
    }
}
