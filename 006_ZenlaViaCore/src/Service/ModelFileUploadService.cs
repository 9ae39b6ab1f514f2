/*
 * Fetches the upload tasks that the platform has assigned to this user and client, then pushes
 * local model folders to it. AppData.IsApiKind2Cloud chooses between the cloud API and the other
 * API at every step. Start sets Running and runs one UploadQueryLvmUploadTask pass, which hands
 * each unfinished type-11 task to a block-upload API. UploadTaskOne and UploadTaskRvt upload files
 * one by one through UpoadTaskModelFile. They resume interrupted work by recording each
 * successfully uploaded relative path in a JSON cache file under basePath\UploadTaskCache and
 * skipping those paths on later runs. Progress goes out through OnClickMouseInvoke events named
 * upload_start, upload_ing and upload_suceess.
 */
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Upload;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Utils.Classes;
using System;
using System.Collections.Generic;
using System.IO;

namespace ZenlaVia.Core.Service
{
    /**
     * 将本地模型文件上传到BDIP平台
     */
    public class ModelFileUploadService : BaseService
    {
        #region ... singleton ...

        private static ModelFileUploadService instance;
        public static ModelFileUploadService Instance
        {
            get
            {
                if (instance == null) instance = new ModelFileUploadService();
                return instance;
            }
            set { instance = value; }
        }

        #endregion ///结束

        #region ... common ...

        #region ... Running ...
        /// <summary>
        /// Start checks this flag so it does not run twice; Stop only clears it.
        /// </summary>
        public bool Running { get; set; }
        #endregion ///结束

        #region ... Start ...
        /// <summary>
        /// Needs a logged-in user in AppData.MyInfo. The query pass is called directly, and Running
        /// stays true afterwards, so a second Start does nothing until Stop or Restart clears the
        /// flag.
        /// </summary>
        public void Start()
        {
            if (AppData.MyInfo != null)
            {
                if (!this.Running && AppData.MyInfo != null)
                {
                    this.Running = true;
                    UploadQueryLvmUploadTask();
                }
            }
        }

        #endregion ///结束

        #region ... Stop ...
        public void Stop(bool doCallback = true)
        {
            this.Running = false;
        }
        #endregion ///结束

        #region ... Restart ...
        /// <summary>
        /// Stop runs first so that Start's Running guard passes and a fresh query pass runs.
        /// </summary>
        public void Restart()
        {
            Stop(false);
            Start();
        }
        #endregion ///结束

        #endregion ///结束
          
        #region ... x UploadingTaskCaches ....

        /// <summary>
        /// Per-task in-memory caches keyed by taskid, created lazily. UploadTaskOne and
        /// UploadTaskRvt prefer an entry here over the cache file on disk.
        /// </summary>
        private Dictionary<string, Dictionary<string, string>> uploadingTaskCaches;
        public Dictionary<string, Dictionary<string, string>> UploadingTaskCaches
        {
            get
            {
                if (uploadingTaskCaches == null)
                {
                    uploadingTaskCaches = new Dictionary<string, Dictionary<string, string>>();
                }
                return uploadingTaskCaches;
            }
        }
        #endregion ///结束

        #region ... x UploadTaskCache  ...

        #region ... BuildUploadTaskCacheFile ...
        /// <summary>
        /// For example, basePath "D:\m" and taskid "42" give "D:\m\UploadTaskCache\42.txt". The
        /// folder is created as a side effect, so Load, Save and Delete all create it too.
        /// </summary>
        public string BuildUploadTaskCacheFile(string basePath, string taskid)
        {
            string uploadTaskCacheFileName = Path.Combine(basePath, "UploadTaskCache", taskid + ".txt");
            FileAccessHelper.CreateFileDirectory(uploadTaskCacheFileName);
            return uploadTaskCacheFileName;
        }
        #endregion ///结束

        #region ... LoadUploadTaskCache ...
        /// <summary>
        /// When deserialization yields null, for example because the file is empty, an empty
        /// dictionary is returned, so callers can always read Count and use ContainsKey.
        /// </summary>
        public Dictionary<string, string> LoadUploadTaskCache(string basePath, string taskid)
        {
            string uploadTaskCacheFileName = BuildUploadTaskCacheFile(basePath, taskid);
            string uploadTaskCacheFileJsonStr = FileAccessHelper.ReaderTxtFile(uploadTaskCacheFileName);
            Dictionary<string, string> uploadTaskCache = JsonHelper.Deserialize<Dictionary<string, string>>(uploadTaskCacheFileJsonStr);
            if (uploadTaskCache == null) uploadTaskCache = new Dictionary<string, string>();
            return uploadTaskCache;
        }
        #endregion ///结束

        #region ... SaveUploadTaskCache ...
        /// <summary>
        /// Rewrites the whole dictionary on every call; a null argument writes an empty map and
        /// returns it.
        /// </summary>
        public Dictionary<string, string> SaveUploadTaskCache(string basePath, string taskid, Dictionary<string, string> uploadTaskCache)
        {
            if (uploadTaskCache == null) uploadTaskCache = new Dictionary<string, string>();
            string uploadTaskCacheFileName = BuildUploadTaskCacheFile(basePath, taskid);
            string uploadTaskCacheFileJsonStr = JsonHelper.Serialize(uploadTaskCache);
            FileAccessHelper.WriteTxtFile(uploadTaskCacheFileJsonStr, uploadTaskCacheFileName);
            return uploadTaskCache;
        }
        #endregion ///结束

        #region ... DeleteUploadTaskCache ...
        public void DeleteUploadTaskCache(string basePath, string taskid)
        {
            string uploadTaskCacheFileName = BuildUploadTaskCacheFile(basePath, taskid);
            FileAccessHelper.DeleteFile(uploadTaskCacheFileName);
        }
        #endregion ///结束

        #endregion ///结束

        #region ... UploadTaskList ...
        public List<UploadTaskEntity> UploadTaskList { get; set; }
        #endregion ///结束

        #region ... UploadQueryLvmUploadTask ...
        /// <summary>
        /// Reads AppData.MyInfo.id without a null check, so callers must have a logged-in user, as
        /// Start ensures.
        /// </summary>
        public void UploadQueryLvmUploadTask()
        {
            
            //执行检测
            long userid = AppData.MyInfo.id;
            string clientNo = AppData.ClientNo;
            ResultEntity rs = null;

            string localModelFullPath = AppData.LocalModelFullPath;
            if (AppData.IsApiKind2Cloud)
            {
                //查询分配给我的上传任务
                rs = CloudBdipApi.QueryLvmUploadTask(userid, clientNo);
            }
            else
            {
                //查询分配给我的上传任务
                rs = BdipApi.QueryLvmUploadTask(userid, clientNo);  
            }
            //URL
            string uploadServerApiUrl = GetUpoadTaskModelFileApiUrl();
            //含有文件位置data
            string fileDataName = GetFileDataNameNew();
            // On a failed query nothing is uploaded, and UploadTaskList keeps the list from the
            // previous pass.
            if (rs.ReadIsOk())
            {
                UploadTaskList = JsonHelper.DeserializeList<UploadTaskEntity>(rs.data);
                if (UploadTaskList != null)
                {
                    foreach (var one in UploadTaskList)
                    {
                        //如果当前任务，是我做的上传模型文件的，则改变我的状态，上传文件
                        if (one.ReadIsUploadType11() && !one.ReadUploadCompleted())
                        {
                            // The start event fires before the block upload. UploadTaskOne raises
                            // the same event itself when it runs.
                            OnClickMouseInvoke("back_service_callback_upload_start", one, null, null);
                            if (AppData.IsApiKind2Cloud)
                            {
                                CloudBdipApi.CloudBdipUpoadTaskModelFileBlock(uploadServerApiUrl, fileDataName, one, userid, clientNo, one.taskid, localModelFullPath);
                            }
                            else
                            {
                                BdipApi.UpoadTaskModelFileBlock(uploadServerApiUrl, fileDataName, one, userid, clientNo, one.taskid, localModelFullPath);
                            }
                        }
                    }
                }
            }
        }
        #endregion ///结束

        #region ... GetUpoadTaskModelFileApiUrl ...

        /// <summary>
        /// Pairs with GetFileDataNameNew: the cloud endpoint takes the file in a form field named
        /// "file".
        /// </summary>
        public string GetUpoadTaskModelFileApiUrl()
        {
            return AppData.IsApiKind2Cloud ? ApiDefine.CloudBdipUpoadTaskModelFile.Url : ApiDefine.UpoadTaskModelFileByBlock.Url;
        }
        #endregion ///结束

        #region ... GetFileDataName ...
        /// <summary>
        /// Gives the older form-field name; the upload methods use whatever name their caller
        /// passes in.
        /// </summary>
        public string GetFileDataName()
        {
            return AppData.IsApiKind2Cloud ? "file" : "fileData";
        }
        #endregion ///结束

        #region ... GetFileDataNameNew ...
        public string GetFileDataNameNew()
        {
            return AppData.IsApiKind2Cloud ? "file" : "fileItemSplit";
        }
        #endregion ///结束

        #region ... UploadTaskOne ...

        /**
         * 执行上传任务，整个模型文件夹 - 可以断点续传
         */
        public bool UploadTaskOne(string uploadServerApiUrl,string fileDataName,UploadTaskEntity one, long userid, string clientNo, string taskid,string basePath)
        {
            // Returns false for tasks that are null, not uploadable or already complete, and also,
            // further down, for an empty or missing model folder.
            if (one == null || !one.CanUpload() || one.ReadUploadCompleted()) { return false; }
            
            // The parts are joined by plain concatenation, so either one.path must start with a
            // separator or basePath must end with one.
            string modelPath = basePath + one.path;

            Console.WriteLine("modelPath路径===" + modelPath);

            //计算文件总数量
            int modelFileCountTotal = FileAccessHelper.FindAllSubFileCount(modelPath, true);
            //获得所有文件列表
            List<FileInfo> subFiles = FileAccessHelper.FindAllSubFile(modelPath, null, true);
            if (subFiles == null || subFiles.Count == 0) { return false; }


            //从缓存获得已经上传好的文件列表
            Dictionary<string, string> uploadTaskCache = null;
            if (UploadingTaskCaches.ContainsKey(taskid))
            {
                uploadTaskCache = UploadingTaskCaches[taskid];
                UploadingTaskCaches[taskid] = uploadTaskCache;
            }
            else
            {
                uploadTaskCache = LoadUploadTaskCache(basePath, taskid);
            }

            OnClickMouseInvoke("back_service_callback_upload_start", one, null, null);

            #region ... 上传 ...
            //是否需要上传源文件
            bool hasSourcefile = one.ReadHasSourcefile();
            if (hasSourcefile)
            {
                modelFileCountTotal++;
            }

            bool allup = true;

            // The progress count starts from the cache. It includes any source-file entry that
            // UploadTaskRvt recorded, because both methods share the same task cache file.
            one.filecountsuccess = uploadTaskCache.Count;
            one.filecounttotal = modelFileCountTotal;


            ResultEntity rs;
            foreach (FileInfo info in subFiles)
            {
                // Every occurrence of basePath is removed, giving the cache key. For example,
                // basePath "D:\m" and "D:\m\p\a.ifc" give "\p\a.ifc".
                string relativePath = info.FullName.Replace(basePath, string.Empty);
                //跳过上传
                if (uploadTaskCache.ContainsKey(relativePath)) continue;

                string subpath = StringUtil.DealFilePath(basePath, info.DirectoryName, true);
                string filename = info.Name;
                string fullFilePath = info.FullName;
                //执行上传
                rs = UpoadTaskModelFile(uploadServerApiUrl, fileDataName,  userid, clientNo, taskid, modelFileCountTotal + "", subpath, filename, fullFilePath);
                //统计最终情况
                if (rs.ReadIsOk())
                {
                    // The cache is saved after every success, so a resumed run re-sends only files
                    // that were never confirmed.
                    uploadTaskCache[relativePath] = ConstantDefine.UploadTaskStatus.上传成功.ToString();
                    SaveUploadTaskCache(basePath, taskid, uploadTaskCache);

                    one.filecountsuccess = uploadTaskCache.Count;
                    OnClickMouseInvoke("back_service_callback_upload_ing", one, null, null);
                }
                // One failure makes the result false, but the loop still tries the remaining
                // files. Failed files stay out of the cache and are retried on the next run.
                allup = allup && rs.ReadIsOk();
            }


            // The success event checks completion without counting the source file. The cache file
            // is kept here and is deleted only by UploadTaskRvt.
            if (one.ReadUploadCompletedExcludeSourceFile())
            {
                OnClickMouseInvoke("back_service_callback_upload_suceess", one, null, null);
            }
            #endregion ///结束

            return allup;
        }
        #endregion ///结束

        #region ... UploadTaskRvt (NoUse) ...
        /**
         * 执行上传任务，上传模型源文件
         */
        public bool UploadTaskRvt(string uploadServerApiUrl,string fileDataName, UploadTaskEntity one, long userid, string clientNo, string taskid, string basePath)
        {
            if (one == null || !one.CanUpload() || one.ReadUploadCompleted()) { return false; }

            // Relies on filecounttotal having been set earlier by UploadTaskOne, whose total
            // already includes the source file.
            int localFileCountTotal = one.filecounttotal;

            //从缓存获得已经上传好的文件列表
            Dictionary<string, string> uploadTaskCache = null;
            if (UploadingTaskCaches.ContainsKey(taskid))
            {
                uploadTaskCache = UploadingTaskCaches[taskid];
                UploadingTaskCaches[taskid] = uploadTaskCache;
            }
            else
            {
                uploadTaskCache = LoadUploadTaskCache(basePath, taskid);
            }


            bool hasSourcefile = one.ReadHasSourcefile();
            bool allup = true;

            //记录上传进度
            one.filecountsuccess = uploadTaskCache.Count; 

            string filesubpath, filename, fullFilePath, relativePath;
            #region ... UpoadTaskModelFile - 上传的模型文件 ...
            if (hasSourcefile)
            {
                relativePath = one.sourcefile;
                //跳过上传
                if (uploadTaskCache.ContainsKey(relativePath)) { }
                else
                {
                    fullFilePath = basePath + one.sourcefile;
                    filename = new FileInfo(fullFilePath).Name;
                    // Every occurrence of the file name is removed from the relative path. For
                    // example, "\p\src\a.rvt" gives the sub-path "\p\src\".
                    filesubpath = one.sourcefile.Replace(filename,string.Empty);

                    ResultEntity rs = UpoadTaskModelFile(uploadServerApiUrl, fileDataName, userid, clientNo, taskid, localFileCountTotal + "", filesubpath, filename, fullFilePath);
                    if (rs.ReadIsOk())
                    {
                        uploadTaskCache[relativePath] = ConstantDefine.UploadTaskStatus.上传成功.ToString();
                        SaveUploadTaskCache(basePath, taskid, uploadTaskCache);

                        one.filecountsuccess = uploadTaskCache.Count;
                        OnClickMouseInvoke("back_service_callback_upload_ing", one, null, null);
                    }
                }
            }
            #endregion ///结束

            //统计上传情况
            #region ... Delete UploadTaskCache ...
            if (one.ReadUploadCompleted())
            {
                DeleteUploadTaskCache(basePath, taskid);
            }
            #endregion ///结束

            return allup;
        }
        #endregion ///结束

        #region ... UpoadTaskModelFile ...
        /// <summary>
        /// Builds a multipart form with the task fields and the file content, posts it, and parses
        /// the JSON reply into a ResultEntity. The whole file is read into memory first.
        /// </summary>
        public ResultEntity UpoadTaskModelFile(string uploadServerApiUrl,string fileDataName, long userid, string clientNo,
             string taskid, string filecountsuccess, string subpath,string fileName, string fullPath)
        {
            ResultEntity rs = null;
            try
            {
                HttpUpload httpUpload = new HttpUpload();
                //api狀態
                httpUpload.SetFieldValue("isapi", "10");
                httpUpload.SetFieldValue("taskid", taskid);
                httpUpload.SetFieldValue("subpath", subpath);
                httpUpload.SetFieldValue("clientNo", clientNo);
                httpUpload.SetFieldValue("fileName", fileName);
                httpUpload.SetFieldValue("userid", userid + "");
                // The file name is sent twice, under both "fileName" and "filename".
                httpUpload.SetFieldValue("filename", fileName);
                httpUpload.SetFieldValue("filecountsuccess", filecountsuccess);

                //模型文件内容
                byte[] filecontent = FileAccessHelper.ReadFileByte(fullPath);
                string contentType = @"application/x-www-form-urlencoded";
                httpUpload.SetFieldValue(fileDataName, fileName, contentType, filecontent);

                string strContent = null;
                string url = uploadServerApiUrl;
                httpUpload.Upload(url, out strContent);

                string msg = strContent;
                rs = JsonHelper.Deserialize<ResultEntity>(msg);
                // An empty or unparsable reply becomes a request-failure result, so callers always
                // get a result that is not null.
                if (rs == null)
                {
                    rs = new ResultEntity();
                    rs.LetRequestFail();
                }
            }
            catch (Exception e)
            {
                // Any exception is logged and turned into a failed result instead of reaching the
                // upload loops.
                LogService.Log(e.StackTrace);
                rs = new ResultEntity();
                rs.LetRequestFail();
            }
            return rs;
        }
        #endregion ///结束
    }
}
