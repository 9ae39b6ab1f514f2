/*
 * Fetches, downloads and installs update packages for one bdipCode and version pair, keeping a
 * JSON update list on disk as the record of progress. StartUpdate runs LoadUpdateList, which
 * merges the stored list with a remote one and saves the result. It then runs
 * DownloadUpdateZipFiles and InstallUpdateZipFiles on that same UpdateListEntity object, and both
 * rewrite the stored list before and after every item. The install step reads the DownFilePath set
 * during download and rebuilds the file name when it is empty. CheckRestartTomcat reads only the
 * stored list; once HasAllSuccess is true it raises the configured version numbers and reruns the
 * background task.
 */
using System;
using ICSharpCode.SharpZipLib.Zip;
using System.Linq;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Model.Update;
using ZenlaVia.Core.Task;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Service
{
    public class AutoUpdateService: BaseService
    {
        #region 实例

        /// <summary>
        /// Single shared instance, created on the first read of Instance and reused by every later
        /// caller.
        /// </summary>
        private static AutoUpdateService instance = null;
        public static AutoUpdateService Instance
        {
            get
            {
                if (instance == null)
                    instance = new AutoUpdateService();

                return instance;
            }
        }

        #endregion
       
        #region 方法

        /// <summary>
        /// Overload that always consults the remote list as well as the stored one.
        /// </summary>
        public bool StartUpdate(string bdipCode, int appVer1, int appVer2)
        {
            return this.StartUpdate(bdipCode, appVer1, appVer2, fromRemote:true);
        }

        public bool StartUpdate(string bdipCode, int appVer1, int appVer2, bool fromRemote)
        {
            // A null list from a load failure makes both following steps return false without
            // touching any files.
            var updateListEntity = this.LoadUpdateList(bdipCode, appVer1,fromRemote);
            var ret = this.DownloadUpdateZipFiles(updateListEntity, bdipCode, appVer1, appVer2);
            // Install is called before ret is read, so installation runs even when the download
            // step returned false; the result is true only if both steps return true.
            ret = this.InstallUpdateZipFiles(updateListEntity, bdipCode, appVer1, appVer2) && ret;
            return ret;
        }

        public UpdateListEntity LoadUpdateList(string bdipCode, int appVer1, bool fromRemote)
        {
            try
            {
                //读本地的更新索引文件列表
                var updatelistPathName = WpfApplicationHelper.GetApplicationUpdateIndexList(bdipCode, appVer1);
                // The stored list is read first; with fromRemote false the method only re-saves
                // it, which is how CheckRestartTomcat uses it.
                var json = FileAccessHelper.ReaderTxtFile(updatelistPathName);
                var updateListEntity = JsonHelper.Deserialize<UpdateListEntity>(json);

                // Stays null unless fromRemote is set and the remote call succeeds; Merge then
                // hands back the local list unchanged.
                UpdateListEntity remoteUpdateListEntity = null;

                if (fromRemote)
                {
                    //去远程获取可更新列表
                    var resutlIndex = BdipApi.LoadBriroRexUpdateList(bdipCode, appVer1);

                    if (resutlIndex.ReadIsOk())
                    {
                        var resultIndexjson = resutlIndex.data.ToString();
                        remoteUpdateListEntity =
                            JsonHelper.Deserialize<UpdateListEntity>(resultIndexjson);
                    }
                }

                //合并列表
                updateListEntity = this.Merge(updateListEntity, remoteUpdateListEntity);

                //存储本地更新列表
                this.StoreUpdateListEntity(bdipCode, appVer1, updateListEntity);

                return updateListEntity;

            }
            catch (Exception e)
            {
                // Any exception in reading, parsing, merging or saving is logged and becomes null,
                // so callers test for null rather than catch.
                LogService.Log(e.Message);
                return null;
            }
        }

        /// <summary>
        /// Null-tolerant merge: whichever side is null yields the other, both null yields null, and
        /// only two non-null lists are combined, through UpdateListEntity.Merge with the first list
        /// as the receiver.
        /// </summary>
        public UpdateListEntity Merge(UpdateListEntity one, UpdateListEntity two)
        {
            if (one == null)
                return two;
            else if (two == null)
                return one;
            else
                return one.Merge(two);
            
        }

        /// <summary>
        /// Writes the list as JSON to the index path, then a second copy wrapped in a ResultEntity
        /// marked ok to the same path plus .reslutentity; an exception during the second write
        /// leaves the first file already written and returns false.
        /// </summary>
        public bool StoreUpdateListEntity(string bdipCode, int appVer1, UpdateListEntity updateList)
        {
            try
            {
                var updateListPathName = WpfApplicationHelper.GetApplicationUpdateIndexList(bdipCode, appVer1);
                var jsonUpdateListEntity = JsonHelper.Serialize(updateList);
                FileAccessHelper.WriteTxtFile(jsonUpdateListEntity, updateListPathName);


                var resultEntity = new ResultEntity();
                resultEntity.LetIsOk(true);
                resultEntity.data = updateList;
                jsonUpdateListEntity = JsonHelper.Serialize(resultEntity);
                FileAccessHelper.WriteTxtFile(jsonUpdateListEntity, updateListPathName+".reslutentity");
                return true;

            }
            catch (Exception e)
            {
                LogService.Log(e.Message);
                return false;
            }
        }

        public bool DownloadUpdateZipFiles(UpdateListEntity updateListEntity, string bdipCode, int appVer1, int appVer2)
        {
            if (updateListEntity == null)
                return false;

            // The entity chooses which items need downloading for this version pair; an empty or
            // null selection returns false.
            var list = updateListEntity.FindNeedDownloadList(appVer1, appVer2);

            if (list == null || list.Count == 0)
                return false;


            var ret = false;
            var downloadPath = WpfApplicationHelper.GetApplicationUpdateDownloadFilePath(bdipCode, appVer1, appVer2);



            foreach (var updateItem in list)
            {
                var url = updateItem.Url;
                var fileName = WpfApplicationHelper.GetApplicationUpdateDownloadFileName(bdipCode, appVer1, appVer2, updateItem.Id);
                // An empty Url cannot be fetched, so the item is marked 下载失败 at once and the loop
                // moves on.
                if (!String.IsNullOrEmpty(url))
                {
                    // The target path is recorded on the item so that InstallUpdateZipFiles unzips
                    // the same file.
                    updateItem.DownFilePath = fileName;
                    //开始下载
                    updateItem.DownState = ConstantDefine.DownloadState.下载中;
                    // Saving before and after each download keeps the stored list in step with
                    // progress, so an interrupted run leaves that item recorded as 下载中.
                    this.StoreUpdateListEntity(bdipCode, appVer1, updateListEntity);

                    ret = this.DownloadUpdateZipFile(url, fileName);
                    updateItem.DownState = ret ? ConstantDefine.DownloadState.下载成功 : ConstantDefine.DownloadState.下载失败;
                    this.StoreUpdateListEntity(bdipCode, appVer1, updateListEntity);
                }
                else
                {
                    updateItem.DownState = ConstantDefine.DownloadState.下载失败;
                    this.StoreUpdateListEntity(bdipCode, appVer1, updateListEntity);
                }

            }

            // Returns true whenever there was a list to process; the outcome of each download is
            // visible only in that item's DownState.
            return true;
        }

        public bool DownloadUpdateZipFile(string httpUrl, string saveFile)
        {
            // The boolean from HttpUtil.DownloadFile is returned unchanged, with its logging
            // turned off.
            return HttpUtil.DownloadFile(httpUrl, saveFile, needLog:false);
        }

        public bool InstallUpdateZipFiles(UpdateListEntity updateListEntity, string bdipCode, int appVer1, int appVer2)
        {
            if (updateListEntity == null)
                return false;

            // The entity chooses the install candidates for the version pair; none returns false.
            var list = updateListEntity.FindNeedInstallList(appVer1, appVer2);
            if (list == null || list.Count<1)
                return false;

            var confRes = false;
            var downloadPath = WpfApplicationHelper.GetApplicationUpdateDownloadFilePath(bdipCode, appVer1, appVer2);
            var pathStartMaster = WpfApplicationHelper.ApplicationStartupPath;
            var pathBdipWebApp = WpfApplicationHelper.ApplicationPath;
            foreach (var updateItem in list)
            {
                var url = updateItem.Url;

                // Prefers the path saved during download, otherwise rebuilds the same name from
                // the item's Id, so installing also works on a list loaded from disk.
                var fileName = !String.IsNullOrEmpty(updateItem.DownFilePath)? updateItem.DownFilePath: WpfApplicationHelper.GetApplicationUpdateDownloadFileName(bdipCode, appVer1, appVer2, updateItem.Id);

                updateItem.Install = ConstantDefine.InstallState.安装中;
                this.StoreUpdateListEntity(bdipCode, appVer1, updateListEntity);

                // Kind decides the unzip target: 主程序 goes into the startup path and 服务器连接配置 into
                // the application path.
                if (updateItem.Kind == ConstantDefine.AutoUpdateKind.主程序)
                {
                    confRes = ZipUtil.UnZip(fileName, pathStartMaster);
                }
                else if (ConstantDefine.AutoUpdateKind.服务器连接配置 == updateItem.Kind)
                {
                    confRes = ZipUtil.UnZip(fileName, pathBdipWebApp);
                }

                updateItem.Install = confRes ? ConstantDefine.InstallState.安装成功 : ConstantDefine.InstallState.安装失败;
                // Saved again so each item's final install state is on disk before the next item
                // starts.
                this.StoreUpdateListEntity(bdipCode, appVer1, updateListEntity);
            }

            // As with downloading, true means the list was processed, not that every unzip worked.
            return true;
        }

        #endregion

        #region 方法——定时检查

        /// <summary>
        /// Returns false when the configuration item or the stored update list cannot be loaded, or
        /// when the list's HasAllSuccess is false; it returns true otherwise.
        /// </summary>
        public bool CheckRestartTomcat()
        {
            var bdipCode = AppData.BdipCode;
            var appVer1 = AppData.AppVer1;

            //获取可更新项目
            var configurationItem = ConfigurationService.Instance.LoadConfigurationItem(bdipCode);
            // fromRemote false keeps this periodic check off the network, though LoadUpdateList
            // still rewrites the stored list.
            var localUpdateList = this.LoadUpdateList(bdipCode, appVer1, fromRemote: false);

            bool isNeedRestart = configurationItem != null && localUpdateList != null && localUpdateList.HasAllSuccess;

            if (!isNeedRestart)
            {
                return false;
            }

            // Example: stored item versions 3 and 5 against a list at 3 and 6 pass (3 <= 3, 5 <
            // 6), so both numbers become 3 and 6; with the list at 3 and 5 nothing changes,
            // because 5 < 5 fails.
            if (configurationItem.AppVer1 <= localUpdateList.AppVer1 && configurationItem.AppVer2 < localUpdateList.AppVer2)
            {
                //更新版本号
                configurationItem.AppVer1 = localUpdateList.AppVer1;
                configurationItem.AppVer2 = localUpdateList.AppVer2;
                // The item file and its entry in the index are both updated, so each holds the new
                // versions.
                ConfigurationService.Instance.StoreConfigurationItem(bdipCode, configurationItem);

                var configurationIndex = ConfigurationService.Instance.LoadConfigurationIndex();
                configurationIndex.AppendOrUpdateItem(configurationItem);
                ConfigurationService.Instance.StoreConfigurationIndex(configurationIndex);

                //重启
                WpfApplicationHelper.Step1_Init(null);

                // Runs only after the new versions are stored and Step1_Init(null) has been
                // called.
                BackgroundTask.Instance.RunTask(killPort:true);

                return true;
            }
            else
            {
                // Both branches return true, so the result does not tell whether the versions
                // changed.
                return true;
            }

        }
        #endregion
    }
}
