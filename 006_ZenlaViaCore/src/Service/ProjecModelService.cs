/*
 * Keeps a per-user catalog of model versions fetched from either the cloud API or the BDIP API,
 * decides which of them to download, and records download progress in an RSA-encrypted JSON file.
 * Start runs LoadProjectModels to fill ModelVersionList and then DoDownload. DoDownload reads the
 * saved state dictionary once and marks models whose URL points at an unzipped offline package. It
 * asks ShouldDown about the rest, hands approved ones to ModelFileDownloadService and rewrites the
 * whole state file after each change. LoadProjectOfflineModeZip registers new offline folders in a
 * separate plain JSON file, which IsOfflineModelUrl consults.
 */
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Model.CloudApi;
using ZenlaVia.Core.Model.Down;
using ZenlaVia.Core.Model.Vto;
using ZenlaVia.Core.Utils;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace ZenlaVia.Core.Service
{
    /// <summary>
    /// 具体项目下模型加载的Service
    /// </summary>
    public class ProjecModelService : BaseService
    {
        /// <summary>
        /// Lazily creates one shared instance on first read, without locking; the setter lets
        /// callers replace it.
        /// </summary>
        public static ProjecModelService Instance
        {
            get
            {
                if (instance == null)
                    instance = new ProjecModelService();
                return instance;
            }
            set
            {
                instance = value;
            }
        }

        private static ProjecModelService instance = null;

        /// <summary>
        /// 当前用户的文件下载状态存储所在地
        /// </summary>
        public static string DownStateFilePath { get; set; }
        /// <summary>
        /// 当前登录用户的文件下载状态存储路径
        /// </summary>
        public static string CurrentUserDownStateFilePath
        {
            get
            {
                // The name is built by plain concatenation, e.g. base path + "P1" + "_" + "42" +
                // ".log" for code P1 and user id 42, so DownStateFilePath must end with a
                // separator; with no logged-in user or an empty base path the result is null.
                if (AppData.MyInfo != null && !string.IsNullOrEmpty(DownStateFilePath))
                    return DownStateFilePath + AppData.BdipCode + "_" + AppData.MyInfo.id + ".log";
                else
                    return null;
            }
        }

        // 获取或下载文件的状态
        public Dictionary<string, ModelDownState> ModelDownStateList
        {
            get
            {
                // Every read reloads the file and decrypts it with the key XML from the
                // RsaPrivateKeyXml setting, so callers should keep the returned dictionary rather
                // than read the property repeatedly; a null file read is replaced by an empty
                // string before decrypting.
                string jmPublicKey = System.Configuration.ConfigurationManager.AppSettings["RsaPrivateKeyXml"];
                string path = CurrentUserDownStateFilePath;
                string content = FileAccessHelper.ReaderTxtFile(path);
                content = RSADecrypt(jmPublicKey, content ?? string.Empty);
                var resList = JsonHelper.Deserialize<Dictionary<string, ModelDownState>>(content);
                // A null deserialization result becomes an empty dictionary, so callers never get
                // null.
                return resList == null ? new Dictionary<string, ModelDownState>() : resList;
            }
            set
            {
                // Writing serializes the whole dictionary (an empty string for null), encrypts it
                // with the RsaPublicKeyXml key and replaces the file; changes to a dictionary
                // taken from the getter are lost unless it is assigned back here.
                string publickeyJmPath = System.Configuration.ConfigurationManager.AppSettings["RsaPublicKeyXml"];

                string content = value == null ? string.Empty : JsonHelper.ConvertToJson(value);
                string path = CurrentUserDownStateFilePath;

                encryptedContent = RSAEncrypt(publickeyJmPath, content);
                FileAccessHelper.WriteTxtFile(encryptedContent, path);

            }
        }

        /// <summary>
        /// Reads and writes the same per-user file with the same key settings as
        /// ModelDownStateList, only typing entries as ModelDownStateVto, so a write through either
        /// property replaces what the other one reads.
        /// </summary>
        public Dictionary<string, ModelDownStateVto> projectStateList
        {
            get
            {

                string publickeyJmPath = System.Configuration.ConfigurationManager.AppSettings["RsaPrivateKeyXml"];
                string path = CurrentUserDownStateFilePath;
                string content = FileAccessHelper.ReaderTxtFile(path);
                content = RSADecrypt(publickeyJmPath, content ?? string.Empty);
                var resList = JsonHelper.Deserialize<Dictionary<string, ModelDownStateVto>>(content);
                return resList == null ? new Dictionary<string, ModelDownStateVto>() : resList;
            }
            set
            {
                string publickeyJmPath = System.Configuration.ConfigurationManager.AppSettings["RsaPublicKeyXml"];

                string content = value == null ? string.Empty : JsonHelper.ConvertToJson(value);
                string path = CurrentUserDownStateFilePath;
                encryptedContent = RSAEncrypt(publickeyJmPath, content);
                FileAccessHelper.WriteTxtFile(encryptedContent, path);

            }
        }
        /// <summary>
        /// Holds the ciphertext from the most recent state write through either setter; each write
        /// overwrites it.
        /// </summary>
        string encryptedContent = "";
        /// <summary>
        /// 公钥加密
        /// </summary>
        /// <param name="publickey">公钥</param>
        /// <param name="content">数据</param>
        /// <returns></returns>
        public string RSAEncrypt(string publickey, string content)
        {
            // Encrypts UTF-8 text block by block, because one RSA call accepts only a limited
            // number of bytes, and returns all cipher blocks joined as one Base64 string.
            RSACryptoServiceProvider rsa = new RSACryptoServiceProvider();

            byte[] str2 = System.Text.Encoding.UTF8.GetBytes(content);
            rsa.FromXmlString(publickey);

            // With PKCS#1 v1.5 padding (the false argument to Encrypt) a block carries at most the
            // key size in bytes minus 11; for a 1024-bit key that is 117, so 300 bytes of JSON
            // become blocks of 117, 117 and 66 bytes, each encrypted to 128 bytes, 384 bytes
            // before Base64.
            var bufferSize = (rsa.KeySize / 8) - 11;
            var buffer = new byte[bufferSize];
            using (System.IO.MemoryStream inputStream = new System.IO.MemoryStream(str2), outputStream = new System.IO.MemoryStream())
            {
                while (true)
                {
                    //分段加密
                    int readSize = inputStream.Read(buffer, 0, bufferSize);
                    // Empty content ends the loop at once and yields an empty string.
                    if (readSize <= 0)
                    {
                        break;
                    }

                    var temp = new byte[readSize];
                    Array.Copy(buffer, 0, temp, 0, readSize);
                    var encryptedBytes = rsa.Encrypt(temp, false);
                    outputStream.Write(encryptedBytes, 0, encryptedBytes.Length);

                }

                return Convert.ToBase64String(outputStream.ToArray());
            }
        }


        /// <summary>
        /// 私钥解密
        /// </summary>
        /// <param name="privatekey">包括公钥私钥</param>
        /// <param name="content">需要解密的数据</param>
        /// <returns></returns>
        public string RSADecrypt(string privatekey, string content)
        {
            // Reverses RSAEncrypt: the key XML must hold the private part of the same key pair,
            // and the decoded input is cut into blocks that are each decrypted alone, with the
            // plain bytes joined in order.
            RSACryptoServiceProvider rsa = new RSACryptoServiceProvider();
            byte[] str2 = Convert.FromBase64String(content);
            rsa.FromXmlString(privatekey);

            // Each cipher block is exactly the key size in bytes, 128 for a 1024-bit key, so the
            // 384-byte example from RSAEncrypt splits into three blocks.
            var bufferSize = (rsa.KeySize / 8);
            var buffer = new byte[bufferSize];
            using (System.IO.MemoryStream inputStream = new System.IO.MemoryStream(str2), outputStream = new System.IO.MemoryStream())
            {
                while (true)
                {
                    //分段解密
                    int readSize = inputStream.Read(buffer, 0, bufferSize);
                    if (readSize <= 0)
                    {
                        break;
                    }

                    var temp = new byte[readSize];
                    Array.Copy(buffer, 0, temp, 0, readSize);
                    var rawBytes = rsa.Decrypt(temp, false);
                    outputStream.Write(rawBytes, 0, rawBytes.Length);

                }
                // Decoded as UTF-8, matching how RSAEncrypt turned the text into bytes.
                return Encoding.UTF8.GetString(outputStream.ToArray());
            }
        }


        public int ModelDownStateListCount
        {
            get
            {
                // Counts entries whose files are all downloaded; each access reads and decrypts
                // the state file again.
                return ModelDownStateList.Where(c => c.Value.IsFileDownAll).Count();
            }
        }

        public static string OfflineModelFilePath { get; set; }
        /// <summary>
        /// Maps offline model folder names to strings, stored as unencrypted JSON at
        /// OfflineModelFilePath; every read reloads the file, every write replaces it, and a null
        /// result becomes an empty dictionary.
        /// </summary>
        public Dictionary<string, string> OffelineModelDics
        {
            get
            {
                string path = ProjecModelService.OfflineModelFilePath;
                string content = FileAccessHelper.ReaderTxtFile(path);
                var resList = JsonHelper.Deserialize<Dictionary<string, string>>(content);
                return resList == null ? new Dictionary<string, string>() : resList;
            }
            set
            {
                string content = value == null ? string.Empty : JsonHelper.ConvertToJson(value);
                string path = ProjecModelService.OfflineModelFilePath;
                FileAccessHelper.WriteTxtFile(content, path);
            }
        }

        public bool Running { get; set; }

        Dictionary<string, LvmDto> modelVersionList;
        /// <summary>
        /// Keyed by each LvmDto's GetIdModelVersoinKey value; the backing dictionary is created on
        /// first read, and the loaders add or replace entries but never remove them.
        /// </summary>
        public Dictionary<string, LvmDto> ModelVersionList
        {
            get
            {
                if (this.modelVersionList == null)
                    this.modelVersionList = new Dictionary<string, LvmDto>();
                return this.modelVersionList;
            }
            set
            {
                this.modelVersionList = value;
            }
        }

        public void Start()
        {
            // Runs only with a logged-in user and when not already running; loading and
            // downloading are called in sequence, and Running is cleared once DoDownload returns.
            if (AppData.MyInfo != null && !Running)
            {
                Running = true;
                LoadProjectModels();
                DoDownload();
                Stop(doCallback: false);
            }
        }

        public void Stop(bool doCallback = true)
        {
            // DoDownload checks this flag before each model, so clearing it makes the rest of its
            // loop skip its work.
            Running = false;
        }

        public void Restart()
        {
            // Clearing Running first lets Start pass its guard even if the flag is still set.
            Stop(doCallback: false);
            Start();
        }

        public void LoadProjectModels()
        {
            // The API kind picks both the endpoint and the response shape: the cloud returns a
            // flat list of tree nodes converted with ToLvmDto, the other API returns projects each
            // holding an lvmList. A failed call returns early and leaves the list unchanged.
            ResultEntity result = AppData.IsApiKind2Cloud ? CloudBdipApi.GetAllChildTreeNodeByUserId(AppData.MyInfo.id) : BdipApi.GetLmvByUserId(AppData.MyInfo.id);
            if (!result.ReadIsOk())
                return;
            if (AppData.IsApiKind2Cloud)
            {

                List<ModelTreeNodeVto> modellist = JsonHelper.DeserializeList<ModelTreeNodeVto>(result.data);
                if (modellist != null && modellist.Count > 0)
                {
                    foreach (var item in modellist)
                    {
                        var lvmDto = item.ToLvmDto();
                        string mk = lvmDto.GetIdModelVersoinKey();
                        // Upserting refreshes an already known model version instead of throwing
                        // on a duplicate key.
                        if (ModelVersionList.ContainsKey(mk))
                            ModelVersionList[mk] = lvmDto;
                        else
                            ModelVersionList.Add(mk, lvmDto);
                    }
                }
            }
            else
            {
                // Projects whose lvmList is null are skipped.
                List<ProjectModelDto> mylist = result.data == null ? null : JsonHelper.Deserialize<List<ProjectModelDto>>(result.data);
                if (mylist != null && mylist.Count > 0)
                {
                    foreach (var model in mylist)
                    {
                        if (model.lvmList != null)
                        {
                            foreach (var lvm in model.lvmList)
                            {
                                string  mk = lvm.GetIdModelVersoinKey();
                                if (ModelVersionList.ContainsKey(mk))
                                    ModelVersionList[mk] = lvm;
                                else
                                    ModelVersionList.Add(mk, lvm);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// 查看模型是否需要下载
        /// </summary>
        /// <param name="lvm"></param>
        /// <returns></returns>
        public bool ShouldDown(LvmDto lvm)
        {
            // Decides from queue membership and the current button state. A cloud model must be in
            // CloudQueue. Under "deleteFile" it is approved only if the checked list is non-empty
            // and lacks its id. Under "Suspend" it is approved only if its id is in jarray, and
            // under any other state it is always approved. E.g. with ids 5 and 7 checked under
            // "deleteFile", model 7 gives false and model 9 true.
            if (AppData.IsApiKind2Cloud)
            {
                if (DownLoadModelQueue.Instance.CloudQueue.ContainsKey(lvm.id.ToString()))
                {
                    if (AppData.buttonStatus == "deleteFile")
                    {
                        if (AppData.getCheckedValue.Count > 0)
                        {
                            for (var j = 0; j < AppData.getCheckedValue.Count; j++)
                            {
                                string downstate = AppData.getCheckedValue[j]["downState"].ToString();
                                long lvmid = (long)AppData.getCheckedValue[j]["lvmid"];
                                if (lvmid == lvm.id)
                                {
                                    return false;
                                }
                            }
                            return true;
                        }
                        else
                        {
                            return false;
                        }
                    }
                    if (AppData.buttonStatus == "Suspend")
                    {
                        if (AppData.jarray.Count > 0)
                        {
                            for (var j = 0; j < AppData.jarray.Count; j++)
                            {
                                string downstate = AppData.jarray[j]["downState"].ToString();
                                long lvmid = (long)AppData.jarray[j]["lvmid"];
                                if (lvmid == lvm.id)
                                {
                                    return true;
                                }
                            }
                            return false;
                        }
                        else
                        {
                            return false;
                        }
                    }
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                // BDIP models in BdipQueue are approved unless the button state is "deleteFile" or
                // "Suspend"; models outside the queue are approved only when their id appears in
                // strList.
                if (DownLoadModelQueue.Instance.BdipQueue.ContainsKey(lvm.id.ToString()))
                {
                    if (AppData.buttonStatus == "deleteFile")
                        return false;
                    else if (AppData.buttonStatus == "Suspend")
                        return false;
                    else
                        return true;
                }
                else
                {
                    if (AppData.strList.Contains(lvm.id.ToString()))
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
        }

        public void DoDownload()
        {
            // The state dictionary is read once and updated in memory; each write below stores the
            // whole dictionary, including waiting entries added earlier in the loop that had no
            // write of their own.
            Dictionary<string, ModelDownState> modelStateList = ModelDownStateList;
            foreach (var key in ModelVersionList.Keys)
            {
                if (Running)
                {
                    LvmDto lvm = ModelVersionList[key];
                    // 判断模型URL是否是用离线加载的
                    if (ProjecModelService.Instance.IsOfflineModelUrl(lvm.url))
                    {
                        // A model served from an unzipped offline package gets a fresh state that
                        // replaces any saved progress, is written at once, and is not downloaded.
                        ModelDownState state = new ModelDownState() { lvm = lvm, IsLoadedOffline = true };
                        if (modelStateList.ContainsKey(key))
                            modelStateList[key] = state;
                        else
                            modelStateList.Add(key, state);
                        ModelDownStateList = modelStateList; //直接复制字典
                        continue;
                    }

                    // Models seen for the first time start as waiting with zero file counts.
                    if (!modelStateList.ContainsKey(key))
                    {
                        ModelDownState newData = new ModelDownState()
                        {
                            DownState = Commons.ConstantDefine.DownloadState.等待下载,
                            lvm = lvm,
                            FileCount = 0,
                            FileDownCount = 0,
                            IsLoadedOffline = false
                        };
                        modelStateList.Add(key, newData);
                    }
                    ModelDownState item = modelStateList[key];
                    // The entry changes only when ShouldDown approves and the download service
                    // reports success; a refused or failed model keeps its previous state.
                    if (ShouldDown(lvm))
                    {
                        // 从服务器上下载这个LVM
                        LvmFilePathDto lvmFilePath = this.GetLvmFilePathFromServer(lvm);
                        ResultEntity rs = ModelFileDownloadService.Instance.StartDownLoad(lvmFilePath);
                        if (rs.ReadIsOk())
                        {
                            item.lvm = lvm;
                            item.FileCount = lvmFilePath.FileDownListCount;
                            item.FileDownCount = lvmFilePath.FileDownOkListCount;
                            // The state follows IsFileDownAll, evaluated after the file counts
                            // have been copied from the server's path list.
                            item.DownState = item.IsFileDownAll ? Commons.ConstantDefine.DownloadState.下载成功 : Commons.ConstantDefine.DownloadState.下载中;
                            modelStateList[key] = item;
                            ModelDownStateList = modelStateList; //直接复制字典
                        }
                    }
                }
            }
        }

        /// <summary>
        /// 获取模型版本的文件路径列表
        /// </summary>
        /// <param name="lvm"></param>
        /// <returns></returns>
        public LvmFilePathDto GetLvmFilePathFromServer(LvmDto lvm)
        {
            // Returns null when lvm is null or the call fails; the request sends the model id and
            // version as strings to whichever API AppData selects.
            LvmFilePathDto dto = null;
            if (lvm != null)
            {
                ResultEntity result = AppData.IsApiKind2Cloud ? CloudBdipApi.GetLvmFilePath(lvm.id.ToString(), lvm.modelVersion.ToString()) : BdipApi.GetLvmFilePath(lvm.id.ToString(), lvm.modelVersion.ToString());
                if (result.ReadIsOk())
                {
                    dto = JsonHelper.Deserialize<LvmFilePathDto>(result.data);
                }
            }
            return dto;
        }

        /// <summary>
        /// 加载线下模型包并解压
        /// </summary>
        /// <param name="zipFile"></param>
        /// <returns></returns>
        public bool LoadProjectOfflineModeZip(string zipFile)
        {
            string modelPath = AppData.LocalModelFullPath;
            // New offline models are found by comparing the model folder's subdirectories before
            // and after unzipping.
            Dictionary<string, System.IO.DirectoryInfo> dicsBefore = FileAccessHelper.GetSubDirectories(AppData.LocalModelFullPath);
            bool decOk = ZipUtil.UnZip(zipFile, modelPath);
            if (!decOk)
                return false;

            Dictionary<string, System.IO.DirectoryInfo> dicsAfter = FileAccessHelper.GetSubDirectories(AppData.LocalModelFullPath);
            // The method returns true only when this comparison yields at least one directory, so
            // a successful unzip that adds nothing still gives false.
            Dictionary<string, System.IO.DirectoryInfo> diffDics = FileAccessHelper.FindAdditionDirectories(dicsAfter, dicsBefore);
            if (diffDics != null && diffDics.Count > 0)
            {
                // Each new folder name is registered with an empty value, keeping existing
                // entries, and the whole dictionary is assigned back so the file is rewritten.
                Dictionary<string, string> dics = OffelineModelDics; //用属性而不是字段，因此不直接赋值
                foreach (var obj in diffDics.Values)
                {
                    if (!dics.ContainsKey(obj.Name))
                    {
                        if (!dics.ContainsKey(obj.Name))
                            dics.Add(obj.Name, "");
                    }
                }
                OffelineModelDics = dics; //用属性而不是字段，因此不直接赋值
            }
            return diffDics != null && diffDics.Count > 0;
        }

        public bool IsOfflineModelUrl(string url)
        {
            if (string.IsNullOrEmpty(url))
                return false;
            // Only the part before the first '/' is matched against the registered folder names,
            // e.g. "abc/v1/model.svf" checks "abc", while a URL without '/' is checked whole; each
            // call reloads the offline file.
            int idx = url.IndexOf("/");
            string modelPath = idx > -1 ? url.Substring(0, idx) : url;
            return OffelineModelDics.ContainsKey(modelPath);
        }
    }
}
