/*
 * Downloads the model files listed in a path DTO from the remote model server into the local model
 * folder. StartDownLoad goes through the DTO's two URL lists and calls DownloadFile for each
 * entry. DownloadFile builds the remote URL with GetFullHttpUrl and maps the relative path under
 * AppData.LocalModelFullPath. It then checks with IsInsideFolder that the target stays inside that
 * folder, makes up to four attempts, and records the outcome in the DTO's FileDownList. Each
 * download returns false at once while ProjecModelService.Instance.Running is false, so that flag
 * must be set before StartDownLoad is called.
 */
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Model.Down;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Utils.Classes;
using System;
using System.IO;

namespace ZenlaVia.Core.Service
{
    /**
     * 从BDIP平台下载模型文件到本地
     */
    public class ModelFileDownloadService : BaseService
    {
        #region ... singleton ...

        /// <summary>
        /// Created lazily on the first get of Instance; the setter lets callers swap the shared
        /// instance.
        /// </summary>
        private static ModelFileDownloadService instance;
        public static ModelFileDownloadService Instance
        {
            get
            {
                if (instance == null) instance = new ModelFileDownloadService();
                return instance;
            }
            set { instance = value; }
        }

        public string LocalModelPath
        {
            get { return AppData.LocalModelFullPath; }
        }

        #endregion ///结束

        #region ... StartDownLoad ...
        /**
         * 开始下载
         */
        public ResultEntity StartDownLoad(LvmFilePathDto lvmFilePath)
        {
            // Only a null DTO marks the result as failed. Failed files leave it marked OK and show
            // up only in FileDownList, and rs.data hands back the same DTO.
            ResultEntity rs = new ResultEntity();
            if (lvmFilePath == null)
            {
                rs.LetIsOk(false);
            }
            else
            {
                if (lvmFilePath.urlFileList != null && lvmFilePath.urlFileList.Count > 0)
                {
                    foreach (string fileUrl in lvmFilePath.urlFileList)
                    {
                        DownloadFile(lvmFilePath, fileUrl);
                    }
                }
                if (lvmFilePath.tdurlFileList != null && lvmFilePath.tdurlFileList.Count > 0)
                {
                    foreach (string fileUrl in lvmFilePath.tdurlFileList)
                    {
                        DownloadFile(lvmFilePath, fileUrl);
                    }
                }
                rs.data = lvmFilePath;
                rs.LetIsOk(true);
            }
            return rs;
        }
        #endregion ///结束

        #region ... DownloadFile ...
        /**下载单个文件**/
        public bool DownloadFile(LvmFilePathDto lvmFilePath, string fileUrl)
        {
            //被停止则需要停止任务
            if (!ProjecModelService.Instance.Running) { return false; }
            if (lvmFilePath == null || string.IsNullOrEmpty(fileUrl)) return false;

            //构建文件的下载地址
            string fileHttpUrl = GetFullHttpUrl(lvmFilePath.modelFileSaveDir, fileUrl);
            //构建文件保存路径
            string localFileFullPath = Path.Combine(AppData.LocalModelFullPath, fileUrl);
            // Path.Combine returns fileUrl unchanged when fileUrl is rooted, so the base folder is
            // prefixed by string concatenation instead. For example, base "D:\models" with
            // "\p\a.ifc" becomes "D:\models\p\a.ifc", and "p\a.ifc" never reaches this branch.
            if (localFileFullPath == fileUrl)
            {//路径有可能不包含盘符
                localFileFullPath = AppData.LocalModelFullPath;
                if (!StringUtil.StartsWithFileSep(fileUrl))
                {
                    localFileFullPath += "\\";
                }
                localFileFullPath += fileUrl;
            }

            bool downOk = false;
            // The containment check runs before any folder is created. A fileUrl whose ".."
            // segments resolve outside the base therefore creates nothing, and its download is
            // recorded as failed.
            if (IsInsideFolder(AppData.LocalModelFullPath, localFileFullPath) && FileAccessHelper.CreateFileDirectory(localFileFullPath))
            {
                int dCnt = 0;
                // The post-increment lets dCnt take the values 0, 1, 2 and 3, so there are at most
                // four attempts, and the loop stops at the first success.
                while (!downOk && dCnt++ < 4)
                {
                    //开始下载文件
                    downOk = HttpUtil.DownloadFile(fileHttpUrl, localFileFullPath, false);
                }
            }

            //记录下载状态
            FileDownState fileDownState = new FileDownState() { fileUrl = fileUrl, downok = downOk };
            // An entry is added for every call that gets past the guards, whether it succeeded or
            // not, keyed by the relative fileUrl.
            lvmFilePath.FileDownList.Add(fileUrl, fileDownState);
            return downOk;
        }
        #endregion ///结束

        #region ... Helper ....

        #region ... GetFullHttpUrl ....
        public string GetFullHttpUrl(string remoteModelPath, string fileUrl)
        {
            string url = AppData.BdipModelServerUrl + remoteModelPath + "/" + fileUrl;
            url = url.Replace("\\", "/");
            return url;
        }
        #endregion ///结束

        #region ... GetFullLocalModelFileUrl ....
        /// <summary>
        /// Uses the same rooted-path rule as DownloadFile, but here no separator is inserted
        /// between the base and a rooted fileUrl.
        /// </summary>
        public string GetFullLocalModelFileUrl(string remoteModelPath, string fileUrl)
        {
            string localFileFullPath = Path.Combine(AppData.LocalModelFullPath, fileUrl);
            return localFileFullPath == fileUrl ? AppData.LocalModelFullPath + fileUrl : localFileFullPath;
        }
        #endregion ///结束

        #region ... IsInsideFolder ....
        /// <summary>
        /// A trailing separator is added to root so that a sibling folder such as "D:\models2" does
        /// not match "D:\models". The comparison ignores case, an empty baseDir means the current
        /// directory, and any GetFullPath exception counts as outside.
        /// </summary>
        private static bool IsInsideFolder(string baseDir, string path)
        {
            try
            {
                string root = Path.GetFullPath(string.IsNullOrEmpty(baseDir) ? "." : baseDir);
                if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()) && !root.EndsWith(Path.AltDirectorySeparatorChar.ToString()))
                {
                    root += Path.DirectorySeparatorChar;
                }
                string full = Path.GetFullPath(path);
                return full.StartsWith(root, StringComparison.OrdinalIgnoreCase);
            }
            catch (Exception)
            {
                return false;
            }
        }
        #endregion ///结束

        #endregion ///结束
    }
}
