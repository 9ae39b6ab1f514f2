/*
 * Polls the cloud platform every 5 seconds for models in trans state 1 with "0" and runs the
 * external conversion command on each one that is downloaded but not yet converted. Start blocks
 * the calling thread until Stop clears Running. Each conversion writes its paths into the shared
 * AppData.ModelTransEntityData before building the command line, so that object ends up holding
 * the last file's paths. TraversingFile and BuildModeTransEntity build and print commands for
 * files under fixed local folders without running them.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Diagnostics;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.ModelTrans;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model.Upload;

using System.Net;
using System.Net.Sockets;
using System.IO;
using System.Text;

namespace ZenlaVia.Core.Service.Trans
{
    /// <summary>
    /// 模型转换服务，对已下载的云端模型文件执行转换
    /// </summary>
    public class ModelTransService : BaseService
    {

        private static ModelTransService instance;

        public static ModelTransService Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new ModelTransService();
                }

                return instance;
            }

            set => instance = value;
        }

        #region 正常的通知任务
        private HttpListener HttpListenerCurrent { get; set; }

        private Thread localThread;

        private readonly object loopLock = new object();

        public bool Running { get; set; }

        public void Start()
        {
            if (!Running)
            {
                // This is the same blocking poll as in the download service: the loop holds the
                // lock and runs on the caller's thread until Stop clears Running.
                lock (loopLock)
                {
                    Running = true;
                    while (Running)
                    {
                        TransModelFiles();
                        Thread.Sleep(5000);
                    }
                }
            }
        }

        public void Stop(bool doCallback = true)
        {
            // The loop ends after its current pass and 5-second pause; the listener and the thread
            // are closed only if they are set.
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
            Stop(false);
            Start();
        }

        public void TransModelFiles()
        {
            ResultEntity result = null;
            if (AppData.IsApiKind2Cloud)
            {
                List<ModelfileInfo> modelfileInfos = null;
                // Same state query as the download and upload services. Each service picks its
                // entries by the per-file flags, so this one acts only on downloaded, unconverted
                // models.
                result = CloudBdipApi.GetModelByTransState(1,"0");
                // There is no try/catch here, so an exception from the query or from a conversion
                // leaves Start and ends polling.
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
        /// 转换一个模型文件
        /// </summary>
        /// <param name="modelfileInfo"></param>
        public void TransModelFile(ModelfileInfo modelfileInfo)
        {
            string modelSourceFile = modelfileInfo.ModelSourceFile;
            bool DownloadSuccess = modelfileInfo.DownloadSuccess;
            bool ModelTransSuccess = modelfileInfo.ModelTransSuccess;

            // Both flags are read once; a model already converted, or not yet downloaded, is left
            // alone in this pass.
            if (DownloadSuccess && (!ModelTransSuccess))
            {
                ModelTransEntity modelTransEntity = AppData.ModelTransEntityData;
                // This fixed path is replaced by modelTransEntity.CommandPath before use, so the
                // executable comes from the shared entity.
                string commandPath = "C:\\ProgramData\\Obmevan\\Obmevan.ForgeEngine.Revit\\CLI\\ForgeEngineRvtCLI.exe";
                string inputFilePathx = modelfileInfo.ModelSourceFile;
                string outputFilePathx = modelfileInfo.ModelCloudTransProcessPath;

                // Writes this file's paths into the shared AppData.ModelTransEntityData, so its
                // input and output stay set to the last converted model.
                modelTransEntity.InputFilePath = inputFilePathx;
                modelTransEntity.OutputFilePath = outputFilePathx;
                commandPath = modelTransEntity.CommandPath;



                string command = modelTransEntity.ToCommand(false);
                // The progress callback only writes the value to Debug output, e.g. 40 becomes
                // 40%.
                SystemUtil.RunExeBatProcess(commandPath, command, delegate (int x)
                {
                    Debug.WriteLine(string.Format("{0}%", x));
                });

            }

        }


        public void TraversingFile()
        {
            string commandRevitPath = "C:\\ProgramData\\Obmevan\\Obmevan.ForgeEngine.Revit\\CLI\\ForgeEngineRvtCLI.exe";
            string commandNavisworkPath = @"C:\ProgramData\Obmevan\RenreVia.BimEngine.Navisworks\CLI\ForgeEngineNwCLI.exe";
            string inputFilePath = @"E:\model\";
            string outputFilePath = @"E:\output\model\";
            string outputRoot = outputFilePath;
            // Lists every file and folder under the fixed input root recursively; folders are
            // skipped because their files are already in the list.
            DirectoryInfo TheFolder = new DirectoryInfo(@inputFilePath);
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
                            // The output path is the root plus the file name, e.g. a.rvt gives
                            // E:\output\model\a.rvt; an empty name keeps the previous file's path.
                            outputFilePath = outputRoot + v.ToString();
                            var vv = StringUtil.BuildGuid();
                        }

                        Console.WriteLine(NextFileSystemInfo.FullName);
                        ModelTransEntity modelTransEntity = BuildModeTransEntity(commandRevitPath, commandNavisworkPath, NextFileSystemInfo.FullName, outputFilePath);
                        // ToCommand(true) is used here, while TransModelFile uses
                        // ToCommand(false); the command is only printed, not run.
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
            // Features starts empty and Allowupgrade false; both tool paths and the input and
            // output paths are copied as given.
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
        #endregion
    }
}
