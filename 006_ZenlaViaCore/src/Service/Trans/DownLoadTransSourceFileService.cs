/*
 * Polls the cloud platform for models waiting to be converted and downloads each one's source file
 * into the local conversion library. Start runs the poll on the calling thread and calls
 * LoadTransModelFile every 5 seconds until Stop clears Running; the static Instance gives one
 * shared object. Each listed ModelfileInfo goes to DownloadOneModelfileInfo, which skips files
 * already marked downloaded. Only cloud mode (AppData.IsApiKind2Cloud) does any work. DownLoadFile
 * is a separate POST-based download that can also copy the file into a month-named folder through
 * CopyDir.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Diagnostics;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.ModelTrans;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model.Upload;
using ZenlaVia.Core.Api;

using System.Net;
using System.Net.Sockets;
using System.IO;
using Obmevan.ForgeEngine.Dwg;
using System.Text;
using ICSharpCode.SharpZipLib.Zip;
using System.Security.Cryptography;

namespace ZenlaVia.Core.Service.Trans
{
    /// <summary>
    /// 转换源文件下载服务，将云端待转换的模型文件下载到本地转换库
    /// </summary>
    public class DownLoadTransSourceFileService : BaseService
    {

        private static DownLoadTransSourceFileService instance;

        public static DownLoadTransSourceFileService Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new DownLoadTransSourceFileService();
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
                // Running is set inside the lock, and the loop keeps the lock until Stop clears
                // Running, so this call blocks its thread for as long as the service runs. A later
                // Start that sees Running true returns at once.
                lock (loopLock)
                {
                    Running = true;
                    while (Running)
                    {
                        LoadTransModelFile();
                        // The pause comes between polls, so Stop takes effect only after the
                        // current poll and pause finish.
                        Thread.Sleep(5000);
                    }
                }
            }
        }

        public void Stop(bool doCallback = true)
        {
            // Clearing Running is what ends the Start loop; the listener and the thread below are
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
            // Start blocks the caller, so Restart does not return while the restarted loop runs.
            Stop(false);
            Start();
        }

        /// <summary>
        /// 将云端已经完成转换的RVT文件下载到指定本地转换文件夹里,然后使用转换程序进行扫描，有其他进程扫描这个文件夹，进行后续处理
        /// </summary>
        public void LoadTransModelFile()
        {
            try
            {
                ResultEntity result = null;
                if (AppData.IsApiKind2Cloud)
                {
                    List<ModelfileInfo> modelfileInfos = null;
                    // The first query's result is overwritten by the second, so only the list for
                    // state 1 with "0" is downloaded.
                    result = Core.Api.CloudBdipApi.GetModelByTransState(0, "1");
                    result = Core.Api.CloudBdipApi.GetModelByTransState(1, "0");
                    if (result.ReadIsOk())
                    {
                        modelfileInfos = JsonHelper.Deserialize<List<ModelfileInfo>>(result.data);
                    }
                    // An error result or an empty list leaves nothing to download in this pass.
                    if (modelfileInfos != null && modelfileInfos.Count > 0)
                    {
                        foreach (var modelfileInfo in modelfileInfos)
                        {
                            DownloadOneModelfileInfo(modelfileInfo);
                        }
                    }
                }
                else
                {
                }
            }
            catch (Exception e)
            {
                // Any exception ends the pass with only its stack trace logged; the Start loop
                // polls again after its pause.
                LogService.LogDay(e.StackTrace);
            }

        }


        /// <summary>
        /// 创建模型文件直传云端任务
        /// </summary>
        /// <param name="modelfileInfo"></param>
        /// <returns></returns>
        public ResultEntity CreateLvmUploadTaskOneModelfileInfo(ModelfileInfo modelfileInfo)
        {
            ResultEntity result = null;
            LocalModelInfoEntity localModelInfoEntity = new LocalModelInfoEntity();
            // Passes an empty LocalModelInfoEntity, so no 3D or 2D URL and no path are sent. Also
            // passes the model's project and directory ids and its user id, with no lvmid, user
            // name or source file, and upload mode 0.
            result = CreateLvmUploadTask(localModelInfoEntity, ConstantDefine.ModelUploadType.模型新建,
                    modelfileInfo.modelName, modelfileInfo.projectId.ToString(), modelfileInfo.dirId.ToString(),
                    string.Empty, modelfileInfo.userid, string.Empty, string.Empty, 0);

            return result;
        }

        public ResultEntity CreateLvmUploadTask(LocalModelInfoEntity localModelInfoEntity, ConstantDefine.ModelUploadType uploadMode, string modelName, string project, string treeid, string lvmid, long userid, string userName, string sourceFile, int uploadModeX)
        {
            // The task id is fixed at "1" and goes in the tenth argument; the first argument of
            // CreatebimModelUploadTask gets null.
            string taskid = "1";
            int fileTotalCount = localModelInfoEntity.FileTotalCount;
            int fileSuccessCount = localModelInfoEntity.FileSuccessCount;
            string clientNo = AppData.ClientNo;

            string downStateValue = string.Empty;
            ResultEntity result = null;


            if (AppData.IsApiKind2Cloud)
            {
                // Strips Path out of each URL, then adds a trailing slash to Path. Example: Path
                // a/b and UrlOf3D a/b/x.svf give UrlOf3D /x.svf and Path a/b/. The passed entity
                // is changed in place, and outside cloud mode the method returns null.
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
                    localModelInfoEntity.Path = localModelInfoEntity.Path + "/";
                }
                result = CloudBdipApi.CreatebimModelUploadTask(null, modelName, localModelInfoEntity.UrlOf3D, localModelInfoEntity.UrlOf2D, project, treeid, localModelInfoEntity.Path, userid, userName, taskid, clientNo, fileTotalCount, sourceFile, uploadModeX);//本地转换模型的1
            }
            else
            {
            }

            return result;
        }


        /// <summary>
        /// 下载一个云端的modelfileInfo，如果已经下载就跳过这一步，
        /// </summary>
        /// <param name="modelfileInfo"></param>
        public void DownloadOneModelfileInfo(ModelfileInfo modelfileInfo)
        {
            bool DownloadSuccess = modelfileInfo.DownloadSuccess;
            if (!DownloadSuccess)
            {
                // Runs only when the entry reports its source as not yet downloaded, so each poll
                // skips files fetched earlier.
                HttpUtil.DownloadFile(modelfileInfo.DownHttpUrl, modelfileInfo.ModelSourceFile,false);//下载到转换库
                DownloadSuccess = modelfileInfo.DownloadSuccess;//重置判断
            }
            // The entry is then handed to CacheData.ReadModelfileInfo by its guid, whether or not
            // a download happened.
            ModelfileInfo modelfileInfoCache = CacheData.ReadModelfileInfo(modelfileInfo.guid, true, modelfileInfo);
        }


        /// <summary>
        /// 下载云平台RVT文件
        /// </summary>
        /// <param name="url"></param>
        /// <param name="param"></param>
        /// <param name="savePath"></param>
        /// <returns></returns>
        public string DownLoadFile(string url, string param, string savePath)
        {


            string fileName = "";

            int childIndex = url.IndexOf("\\");
            if (childIndex > -1)
            {
                fileName = url.Substring(url.LastIndexOf("\\") + 1);
            }
            else
            {
                fileName = url.Substring(url.LastIndexOf("/") + 1);
            }
            fileName = System.IO.Path.GetFileName(fileName);

            //使用Http请求体（post）请求文件结构
            byte[] b = Encoding.UTF8.GetBytes(param);
            HttpWebRequest request = WebRequest.Create(url) as HttpWebRequest;
            // ServicePointManager is process-wide, so turning off Expect: 100-continue also
            // affects every later request in the process; the body is sent without waiting for an
            // interim reply.
            ServicePointManager.Expect100Continue = false;
            // The param string, encoded as UTF-8 above, is sent as a form-encoded POST body; a
            // null param throws in GetBytes before any request is made.
            request.Method = "POST";
            request.ContentType = "application/x-www-form-urlencoded";


            using (Stream sr = request.GetRequestStream())
            {
                sr.Write(b, 0, b.Length);
            }

            HttpWebResponse response = request.GetResponse() as HttpWebResponse;


            //请求响应文件流
            Stream stream = response.GetResponseStream();

            //判断保存路径文件夹是否存在
            if (!Directory.Exists(savePath)) {
                Directory.CreateDirectory(savePath);
            }



            string fileFullPath = savePath + "/" + fileName;

            string baseFullPath = System.IO.Path.GetFullPath(savePath).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar;
            // Rejects an empty name, or one whose full path resolves outside savePath, e.g. ..
            // pointing at savePath's parent. The base gets exactly one trailing separator, so a
            // sibling folder sharing the prefix does not pass. Case is ignored, as it is for
            // Windows paths.
            if (string.IsNullOrEmpty(fileName) || !System.IO.Path.GetFullPath(fileFullPath).StartsWith(baseFullPath, StringComparison.OrdinalIgnoreCase))
            {
                stream.Close();
                response.Close();
                throw new IOException("Invalid file name: " + fileName);
            }

            Stream f = new FileStream(fileFullPath, FileMode.Create);

            // Copies the response in 1024-byte chunks until Read returns 0 at end of stream;
            // FileMode.Create overwrites an existing file.
            byte[] bf = new byte[1024];

            int count = stream.Read(bf, 0, bf.Length);

            while (count > 0)
            {
                f.Write(bf, 0, count);
                count = stream.Read(bf, 0, bf.Length);
            }

            f.Close();
            stream.Close();

            // The hash is of the file name, not the file content; the file is copied into the
            // month folder only when the hash equals this fixed 30-character value.
            string md5 = Encrypt(fileName);
            System.Console.WriteLine("MD==="+md5);
            if (md5.Equals("32c95112117b4b708620fea7347172")) {
                CopyDir(fileFullPath);
            }

            return savePath;
        }


        public  void CopyDir(string file)
        {
            try
            {
                // The folder name is the year followed by a two-digit month: month 3 gets a 0
                // prefix, month 11 does not.
                DateTime dateTime = DateTime.Now;
                string year = dateTime.Year.ToString();
                int month = dateTime.Month;
                string monthx = "";
                if (month >= 10)
                {
                    monthx = year + month.ToString();
                }
                else
                {
                    monthx = year + "0" + month.ToString();
                }
                string fileName = "";
                string savePath = AppData.LocalModelFullModelTransPath_Transfer;
                //判断保存路径文件夹是否存在
                if (!Directory.Exists(savePath))
                {
                    Directory.CreateDirectory(savePath);
                }
                // The month name is appended to savePath with no separator; CreateDirectory does
                // nothing if the folder already exists.
                fileName = savePath + monthx;
                Directory.CreateDirectory(fileName);
                Console.WriteLine(fileName);
                // from 源文件 to 另存为file
                File.Copy(file, fileName + "/" + System.IO.Path.GetFileName(file),true);//true 强制覆盖相同文件，false 为不覆盖
            }
            catch (Exception e)
            {

                // Any failure, including a failed copy, is only logged, so DownLoadFile still
                // returns normally.
                Core.Log.LogService.Log(e.Message,e.StackTrace);
            }
        }

        /// <summary>
        ///  文件md5
        /// </summary>
        /// <param name="strFile"></param>
        /// <returns></returns>
        public string  Encrypt(string strFile)
        {
            // Hashes the string's bytes in the system default code page, so the result for
            // non-ASCII names depends on the machine.
            MD5 md5 = new MD5CryptoServiceProvider();
            byte[] data = System.Text.Encoding.Default.GetBytes(strFile);
            byte[] result = md5.ComputeHash(data);
            md5.Clear();
            string re = "";
            // The loop stops one byte short, so 15 of the 16 hash bytes become hex and the result
            // has 30 characters. Each byte is lowercase hex padded to two digits, e.g. 0x0A gives
            // 0a.
            for (int i = 0; i < result.Length - 1; i++)
            {   // x 表示十六进制数，pudding 补足位数
                re += result[i].ToString("x").PadLeft(2, '0');
            }
            return re;
        }
        #endregion
    }
}
