/*
 * Polls every 5 seconds for models in trans state 1 with "0" and pushes each converted one to the
 * cloud. The steps are: zip the conversion output, create an upload task, upload the zip, merge
 * its blocks, then set trans state 2. The DownloadSuccess, ModelTransSuccess and
 * ProcessZipFileSuccess flags on each ModelfileInfo decide which steps run, so a model still
 * waiting for download or conversion is skipped. Each server call runs only if the one before it
 * reported ok. Start blocks the calling thread until Stop clears Running.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Net;
using System.Net.Sockets;
using System.IO;
using System.Text;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.ModelTrans;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model.Upload;

namespace ZenlaVia.Core.Service.Trans
{
    /// <summary>
    /// 模型转换结果上传服务，将转换后的模型压缩并上传到云平台
    /// </summary>
    public class ModelTransUploadService : BaseService
    {

        private static ModelTransUploadService instance;

        public static ModelTransUploadService Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new ModelTransUploadService();
                }

                return instance;
            }

            set => instance = value;
        }

        #region 正常的通知任务
        private HttpListener HttpListenerCurrent { get; set; }

        private Thread localThread;

        public bool Running { get; set; }

        public void Start()
        {
            // This loop takes no lock, unlike the other two services; it still runs on the
            // caller's thread until Stop clears Running.
            if (!Running)
            {
                Running = true;
                while (Running)
                {
                    ZipUploadModelFiles();
                    Thread.Sleep(5000);
                }
            }
        }

        public void Stop(bool doCallback = true)
        {
            // The loop ends after the current pass and pause; the listener and the thread are
            // closed only if they are set.
            Running = false;

            //监听服务关闭
            if (HttpListenerCurrent != null)
            {
                HttpListenerCurrent.Close();
                HttpListenerCurrent.Abort();//用来终止HttpListenerCurrent.GetContext();
                HttpListenerCurrent = null;
            }

            //线程关闭
            if (localThread != null)
            {
                try
                {
                    localThread.Abort();//完全停止线程，不可恢复
                }
                catch (Exception)
                {
                }
                finally
                {
                    localThread = null;
                }
            }

        }

        public void Restart()
        {
            // Start blocks, so Restart returns only once the restarted loop ends.
            Stop(false);
            Start();
        }

        public void ZipUploadModelFiles()
        {
            ResultEntity result = null;
            if (AppData.IsApiKind2Cloud)
            {
                List<ModelfileInfo> modelfileInfos = null;
                // Same query as the conversion service; only entries both downloaded and converted
                // get past TransModelFile's first check.
                result = CloudBdipApi.GetModelByTransState(1,"0");
                if (result.ReadIsOk())
                {
                    modelfileInfos = JsonHelper.Deserialize<List<ModelfileInfo>>(result.data);
                }
                if (modelfileInfos != null && modelfileInfos.Count > 0)
                {
                    foreach (var modelfileInfo in modelfileInfos)
                    {
                        TransModelFile(modelfileInfo);
                    }
                }
            }
            else
            {
            }

        }


        /// <summary>
        /// 加载到云平台
        /// </summary>
        /// <param name="modelfileInfo"></param>
        public void TransModelFile(ModelfileInfo modelfileInfo)
        {
            string modelSourceFile = modelfileInfo.ModelSourceFile;
            bool DownloadSuccess = modelfileInfo.DownloadSuccess;
            bool ModelTransSuccess = modelfileInfo.ModelTransSuccess;
            bool ProcessZipFileSuccess = modelfileInfo.ProcessZipFileSuccess;

            // Stops here for a model not yet downloaded or converted; both flags are read once on
            // entry.
            if (DownloadSuccess && ModelTransSuccess)
            {
                //模型压缩
                if (!ProcessZipFileSuccess)
                {
                    // Zips the conversion output folder only when no zip is recorded yet. The flag
                    // is then read again, so a failed zip skips all upload steps.
                    ZipUtil.ZipDirectory(modelfileInfo.ModelCloudTransProcessPath, modelfileInfo.ModelCloudTransProcessZipFile);
                    ProcessZipFileSuccess = modelfileInfo.ProcessZipFileSuccess;
                }
                
                

                ResultEntity result = null;
                //模型上传到云平台文件目录中
                //只有转换成功，才能上传
                if (DownloadSuccess && ModelTransSuccess && ProcessZipFileSuccess)
                {
                    // FileTotalCount is the zip's block count, and Path is the zip path without
                    // its extension, sent as the upload path prefix.
                    LocalModelInfoEntity localModelInfoEntity = new LocalModelInfoEntity();
                    localModelInfoEntity.FileTotalCount = modelfileInfo.ProcessZipFileBlockCount;
                    localModelInfoEntity.Path = modelfileInfo.SvfZipFilePathWithOutExt;//压缩文件前缀
                    // The task id is the model guid. Project, lvmid and user name are empty, the
                    // physical address is sent as the source file, upload type is "2" and upload
                    // mode 0.
                    result = CreateLvmUploadTask(modelfileInfo.guid, localModelInfoEntity, ConstantDefine.ModelUploadType.模型新建,
                        modelfileInfo.modelName, string.Empty, modelfileInfo.dirId.ToString(),
                        string.Empty, modelfileInfo.userid, string.Empty, modelfileInfo.physicalAddress, "2", 0);
                    if (result.ReadIsOk())
                    {
                        if (AppData.IsApiKind2Cloud)
                        {
                            // Upload, merge and state update run in order, each only after the
                            // previous result is ok. On any failure the remaining steps are
                            // skipped for this pass.
                            result = CloudBdipApi.UpoadTaskModelFile(modelfileInfo);
                            if (result.ReadIsOk())
                            {

                                string SvfZipFileNameRealName = modelfileInfo.ModelCloudTransProcessZipFileName;
                                // The merge uses the zip's real file name and its block count.
                                result = CloudBdipApi.CloudBdipMutiThreadMerageFileV2(modelfileInfo.guid, SvfZipFileNameRealName,"0", modelfileInfo.ModelCloudTransProcessZipFileBlockCount);
                                if (result.ReadIsOk())
                                {

                                    // Trans state 2 is sent with this client's number only after
                                    // the merge succeeds.
                                    result = CloudBdipApi.UpdateTransState(modelfileInfo.guid, AppData.ClientNo, 2);
                                }
                            }
                        }
                    }
                }

            }

        }






        public void TraversingFile()
        {
            string commandRevitPath = "C:\\ProgramData\\Obmevan\\Obmevan.ForgeEngine.Revit\\CLI\\ForgeEngineRvtCLI.exe";
            string commandNavisworkPath = @"C:\ProgramData\Obmevan\Obmevan.ForgeEngine.Revit\CLI\ForgeEngineRvtCLI.exe";
            string inputFilePath = @"E:\model\";
            string outputFilePath = @"E:\output\model\";
            string outputRoot = outputFilePath;
            DirectoryInfo TheFolder = new DirectoryInfo(@inputFilePath);
            // Prints a conversion command for each file under the fixed input root, skipping
            // folder entries; nothing is run or uploaded.
            FileSystemInfo[] fileInfos = TheFolder.GetFileSystemInfos("*", SearchOption.AllDirectories);
            StringBuilder sb = new StringBuilder();
            foreach (FileSystemInfo NextFileSystemInfo in fileInfos)
                if (NextFileSystemInfo is DirectoryInfo)
                {
                    // Files in subfolders are already listed in fileInfos.
                    continue;
                }
                else
                {
                    if (NextFileSystemInfo != null && NextFileSystemInfo.Exists)
                    {

                        if (!string.IsNullOrEmpty(NextFileSystemInfo.Name))
                        {
                            var v = NextFileSystemInfo.Name;
                            // The output path is the root plus the file name; an empty name keeps
                            // the previous path.
                            outputFilePath = outputRoot + v.ToString();
                            var vv = StringUtil.BuildGuid();
                        }

                        Console.WriteLine(NextFileSystemInfo.FullName);
                        ModelTransEntity modelTransEntity = BuildModeTransEntity(commandRevitPath, commandNavisworkPath, NextFileSystemInfo.FullName, outputFilePath);
                        string command = modelTransEntity.ToCommand(true);
                        Console.WriteLine(command);
                        Console.WriteLine(outputFilePath + "\r\n");


                    }
                }
        }




        /// <summary>
        /// 构建ModelTransEntity
        /// </summary>
        /// <param name="commandRevitPath"></param>
        /// <param name="commandNavisworkPath"></param>
        /// <param name="inputFilePath"></param>
        /// <param name="outputFilePath"></param>
        /// <returns></returns>
        public ModelTransEntity BuildModeTransEntity(string commandRevitPath, string commandNavisworkPath, string inputFilePath, string outputFilePath)
        {
            // Starts with an empty feature list and Allowupgrade false; the paths are copied as
            // given.
            List<FeatureInfo> features = new List<FeatureInfo>();

            ModelTransEntity modelTransEntity = new ModelTransEntity
            {
                CommandRevitPath = commandRevitPath,
                CommandNavisworkPath = commandNavisworkPath,
                InputFilePath = inputFilePath,
                OutputFilePath = outputFilePath,
                Features = features,
                Allowupgrade = false
            };

            return modelTransEntity;
        }



        /// <summary>
        /// 模型附件上传
        /// </summary>
        /// <param name="taskid"></param>
        /// <param name="localModelInfoEntity"></param>
        /// <param name="uploadMode"></param>
        /// <param name="modelName"></param>
        /// <param name="project"></param>
        /// <param name="treeid"></param>
        /// <param name="lvmid"></param>
        /// <param name="userid"></param>
        /// <param name="userName"></param>
        /// <param name="sourceFile"></param>
        /// <param name="uploadType"></param>
        /// <returns></returns>
        public ResultEntity CreateLvmUploadTask(string taskid, LocalModelInfoEntity localModelInfoEntity, ConstantDefine.ModelUploadType uploadMode, string modelName, string project, string treeid, string lvmid, long userid, string userName, string sourceFile, string uploadType, int uploadModeX)
        {
            if (string.IsNullOrEmpty(taskid))
            {
                // A missing task id is replaced by a new guid; TransModelFile passes the model
                // guid, so this applies only when that guid is empty.
                taskid = StringUtil.BuildGuid();
            }
            int fileTotalCount = localModelInfoEntity.FileTotalCount;
            int fileSuccessCount = localModelInfoEntity.FileSuccessCount;
            string clientNo = AppData.ClientNo;

            string downStateValue = string.Empty;
            sourceFile = StringUtil.CombineStartsWithFileSep(sourceFile);
            ResultEntity result = null;

            if (AppData.IsApiKind2Cloud)
            {
                // Removes the Path prefix from the 3D and 2D URLs in place. Unlike the download
                // service's version, no trailing slash is added to Path.
                if (!string.IsNullOrEmpty(localModelInfoEntity.UrlOf3D) && !string.IsNullOrEmpty(localModelInfoEntity.Path))
                {
                    localModelInfoEntity.UrlOf3D = localModelInfoEntity.UrlOf3D.Replace(localModelInfoEntity.Path, "");
                }
                if (!string.IsNullOrEmpty(localModelInfoEntity.UrlOf2D) && !string.IsNullOrEmpty(localModelInfoEntity.Path))
                {
                    localModelInfoEntity.UrlOf2D = localModelInfoEntity.UrlOf2D.Replace(localModelInfoEntity.Path, "");
                }

                if (!string.IsNullOrEmpty(localModelInfoEntity.Path))
                {
                    localModelInfoEntity.Path = localModelInfoEntity.Path ;
                }
                result = CloudBdipApi.CreateModelUploadTask(taskid, modelName, localModelInfoEntity.UrlOf3D, localModelInfoEntity.UrlOf2D, project, treeid, localModelInfoEntity.Path, userid, userName, uploadType, clientNo, fileTotalCount, sourceFile, uploadModeX);
            }
            else
            {
                //判断更新模型还是更新资料
                if (ConstantDefine.ModelUploadType.模型更新 == uploadMode)
                {
                    downStateValue = lvmid + "@#@version";
                }
                if (ConstantDefine.ModelUploadType.资料更新 == uploadMode)
                {
                    downStateValue = lvmid + "@#@noversion";
                }
                // This call also sends fileSuccessCount, which the cloud call does not take.
                result = BdipApi.CreateLvmUploadTask(downStateValue, modelName, localModelInfoEntity.UrlOf3D, localModelInfoEntity.UrlOf2D, project, treeid, localModelInfoEntity.Path, userid, userName, uploadType, clientNo, fileTotalCount, fileSuccessCount, sourceFile, uploadModeX);
            }


            return result;
        }


        #endregion
    }
}
