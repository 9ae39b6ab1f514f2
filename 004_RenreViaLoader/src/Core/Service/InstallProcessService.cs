/*
 * Runs the loader's install and uninstall work and reports progress as named events on
 * EventBusService. Every event in one run carries the same ModelData instance, whose Percent
 * climbs from 0 to 100. Install copies every file under the source directory into the target and
 * records each copy. It then writes the registry entries and saves the record as JSON in the
 * target. Uninstall finds that JSON through the install location stored in the registry, deletes
 * the listed files and any empty folders, then clears the registry entries. Older installs can
 * first be removed through their own registered uninstall command.
 */
using RenreViaLoader.Core.Model;
using RenreViaLoader.Core.Utils;
using Newtonsoft.Json;
using System;
using System.Diagnostics;
using System.IO;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Service;

namespace RenreViaLoader.Core.Service
{
    /// <summary>
    /// 安装、卸载过程
    /// 进度事件 install_process_* / uninstall_process_* 经 EventBusService 发出，数据为 ModelData
    /// </summary>
    public class InstallProcessService
    {
        private static InstallProcessService instance;
        public static InstallProcessService Instance
        {
            get
            {
                if (instance == null)
                    instance = new InstallProcessService();
                return instance;
            }
        }

        /// <summary>
        /// 安装前，卸载一代安装程序安装的版本
        /// </summary>
        public void BeforeInstall_UninstallOne()
        {
            // The first-generation uninstaller runs with only its registered arguments and no
            // extra ones.
            RunUninstall(RegistryKeyUtil.ReadInstallRenreViaOne(), "");
        }

        /// <summary>
        /// 安装前，卸载二代安装程序安装的版本（升级：旧的安装程序立即卸载后退出）
        /// </summary>
        public void BeforeInstall_UninstallTwo()
        {
            // The extra "-upgrade" argument makes the old loader set IsCallbyUninstallNow at
            // startup.
            RunUninstall(RegistryKeyUtil.ReadInstallRenreViaTwo(), " \"-upgrade\"");
        }

        private void RunUninstall(BdipInstallInfoEntity installInfo, string moreArgs)
        {
            // Nothing runs when there is no install record, or when the uninstall string can't be
            // split into an exe and its arguments.
            if (installInfo == null)
                return;
            UninstallStringEntity part = installInfo.UninstallString2Part();
            if (!part.ReadIsOk())
                return;
            try
            {
                // Quotes around the registered exe path are stripped before the start. WaitForExit
                // then blocks the caller until the old uninstaller process ends.
                Process process = Process.Start(part.ExePath.Trim('"'), part.ExeArgs + moreArgs);
                process.WaitForExit();
            }
            catch (Exception e)
            {
                // A failure to start or wait is only logged; the caller gets no signal.
                LogService.Log(e.Message);
            }
        }

        /// <summary>
        /// 安装：复制安装程序目录下的文件到安装目录，注册自定义协议和卸载信息
        /// </summary>
        /// <param name="sourcePath">安装程序目录</param>
        /// <param name="targetAppPath">安装目录</param>
        public void InstallProcessStart(string sourcePath, string targetAppPath)
        {
            // One ModelData object is reused for every event of this run, so listeners see the
            // same instance with Percent updated.
            ModelData data = new ModelData();
            data.InstallPathEntityItem = new InstallPathEntity(targetAppPath);
            data.Percent = 0;
            EventBusService.Instance.OnClickMouseInvoke("install_process_start", data, this, null);
            try
            {
                InstallfileListEntity installfileList = new InstallfileListEntity();
                // The root is made a full path with no trailing separator, so
                // Substring(sourceRoot.Length + 1) drops exactly the root and the separator after
                // it: for root C:\src\ and file C:\src\a\b.dll the relative part is a\b.dll.
                string sourceRoot = new DirectoryInfo(sourcePath).FullName.TrimEnd('\\', '/');
                // The search is recursive. An empty source directory gives no files: the loop is
                // skipped, so the percent division never runs with zero.
                FileInfo[] allfiles = new DirectoryInfo(sourceRoot).GetFiles("*", SearchOption.AllDirectories);
                int count = 0;
                foreach (var file in allfiles)
                {
                    string targetFile = Path.Combine(targetAppPath, file.FullName.Substring(sourceRoot.Length + 1));
                    // Creates any missing parent folders, so the source's nested folder layout is
                    // rebuilt on demand.
                    Directory.CreateDirectory(Path.GetDirectoryName(targetFile));
                    // Files that already exist in the target are overwritten.
                    file.CopyTo(targetFile, true);
                    // The target path goes into the list that uninstall reads back later.
                    installfileList.AppendFileList(new FileInfo(targetFile));
                    // count rises before the percent is computed, so the last file gives exactly
                    // 90. With 45 files, the 9th gives 9 * 90 / 45 = 18.
                    count++;
                    // Copying takes 90 percent, the registry the rest.
                    data.Percent = count * 90 / allfiles.Length;
                    EventBusService.Instance.OnClickMouseInvoke("install_process_doing", data, this, null);
                }

                // 安装路径：客户端（字体下载、迁移模型库）从这里读
                InstallService.Instance.RegistrySaveInstallPath(targetAppPath);
                // Registers the custom URL protocol against the installed RenreVia.exe path. The
                // same file list object is passed to this call.
                RegistryKeyUtil.RegisteWindowsSelfProtocal2(installfileList, data.InstallPathEntityItem.TargetPath_Application_RenreVia_Exe);

                // Builds the second-generation uninstall entry. Its UninstallExePath points at the
                // copied loader exe.
                BdipInstallInfoEntity installInfo = new BdipInstallInfoEntity();
                installInfo.RegistryKeyNodeName = InstallInfoDefine.menuNameTwo;
                installInfo.DisplayName = InstallInfoDefine.lnkNameTwo;
                // The displayed version is the running loader assembly's version.
                installInfo.DisplayVersion = typeof(InstallProcessService).Assembly.GetName().Version.ToString();
                installInfo.HelpLink = InstallInfoDefine.CompanyUrl;
                installInfo.URLInfoAbout = InstallInfoDefine.CompanyUrl;
                installInfo.InstallLocation = targetAppPath;
                installInfo.NoModify = 1;
                installInfo.NoRepair = 1;
                installInfo.UninstallExePath = data.InstallPathEntityItem.TargetPath_Application_Loader_Exe;
                installInfo.InstallerVersion = InstallInfoDefine.安装程序版本_二代;
                RegistryKeyUtil.RegisteUninstallInfo(installInfo);
                // Recording the key name in the list lets uninstall find it again from the JSON.
                installfileList.RegeditUninstall.Add(installInfo.RegistryKeyNodeName);

                // The list is written last, after the registry steps, so it already holds
                // RegeditUninstall. A failure before this point leaves no list file. The list file
                // is not in its own FileList.
                File.WriteAllText(data.InstallPathEntityItem.TargetPath_InstallfileList, JsonConvert.SerializeObject(installfileList));
                data.Percent = 100;
                EventBusService.Instance.OnClickMouseInvoke("install_process_success", data, this, null);
            }
            catch (Exception e)
            {
                // Any failure ends the run with install_process_fail at the last reached Percent.
                // Files already copied and registry entries already written stay in place.
                LogService.Log(e.Message);
                EventBusService.Instance.OnClickMouseInvoke("install_process_fail", data, this, null);
            }
        }

        /// <summary>
        /// 卸载：删除安装文件列表中的文件，清理注册表
        /// </summary>
        public void UninstallProcessStart()
        {
            // InstallPathEntityItem stays null unless an install location is found, so listeners
            // of these events must accept a null path.
            ModelData data = new ModelData();
            data.Percent = 0;
            EventBusService.Instance.OnClickMouseInvoke("uninstall_process_start", data, this, null);
            try
            {
                InstallfileListEntity installfileList = null;
                // The install location comes from the second-generation registry entry.
                BdipInstallInfoEntity installInfo = RegistryKeyUtil.ReadInstallRenreViaTwo();
                if (installInfo != null && !string.IsNullOrEmpty(installInfo.InstallLocation))
                {
                    data.InstallPathEntityItem = new InstallPathEntity(installInfo.InstallLocation);
                    string listPath = data.InstallPathEntityItem.TargetPath_InstallfileList;
                    // With no list file, no files are deleted and installfileList stays null for
                    // the registry cleanup below.
                    if (File.Exists(listPath))
                    {
                        installfileList = JsonConvert.DeserializeObject<InstallfileListEntity>(File.ReadAllText(listPath));
                        int count = 0;
                        foreach (var file in installfileList.FileList)
                        {
                            try
                            {
                                File.Delete(file);
                            }
                            catch (Exception e)
                            {
                                // A file in use (the running uninstaller itself) stays.
                                LogService.Log(e.Message);
                            }
                            // count rises even when a delete failed, so the bar still reaches 90.
                            // With 200 entries, the 50th gives 50 * 90 / 200 = 22.
                            count++;
                            data.Percent = count * 90 / installfileList.FileList.Count;
                            EventBusService.Instance.OnClickMouseInvoke("uninstall_process_doing", data, this, null);
                        }
                        // The list file is not in its own FileList, so it is deleted here, before
                        // the folder sweep, to let the root folder become empty.
                        File.Delete(listPath);
                        DeleteEmptyDirectory(installInfo.InstallLocation);
                    }
                }

                // Without a file list the recorded keys are unknown: every RenreVia entry goes.
                if (!RegistryKeyUtil.CleanInstallRetistInfo(installfileList))
                {
                    // Runs whenever the targeted cleanup reports false.
                    RegistryKeyUtil.CleanInstallRetistInfoAll();
                }
                // Success is reported even when no install record or file list was found.
                data.Percent = 100;
                EventBusService.Instance.OnClickMouseInvoke("uninstall_process_success", data, this, null);
            }
            catch (Exception e)
            {
                // Any failure ends with uninstall_process_fail. Files already deleted stay
                // deleted.
                LogService.Log(e.Message);
                EventBusService.Instance.OnClickMouseInvoke("uninstall_process_fail", data, this, null);
            }
        }

        /// <summary>
        /// Removes empty folders bottom-up: subfolders are handled first, so a folder whose
        /// subfolders were all empty becomes empty itself and is deleted in the same pass. A folder
        /// still holding any file, such as a locked uninstaller, stays, and so do its ancestors.
        /// </summary>
        private static void DeleteEmptyDirectory(string path)
        {
            if (!Directory.Exists(path))
                return;
            foreach (var dir in Directory.GetDirectories(path))
            {
                DeleteEmptyDirectory(dir);
            }
            if (Directory.GetFileSystemEntries(path).Length == 0)
            {
                Directory.Delete(path);
            }
        }
    }
}
