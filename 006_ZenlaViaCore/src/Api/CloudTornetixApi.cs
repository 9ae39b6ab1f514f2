/*
 * Wraps the cloud service's HTTP endpoints as stateless static methods that read AppData for
 * version fields. Most methods fill a string dictionary with request fields, using an ApiDefine
 * entry for the URL and often its Method value. They then hand it to CallApi, which adds the
 * version fields, sends GET or POST through HttpUtil and turns the JSON reply into a ResultEntity.
 * Failures are logged and come back as a request-failed entity rather than an exception. File
 * uploads instead read the file in 3 MiB blocks and post each through HttpUpload with its index
 * and an MD5 of its bytes, reporting accepted blocks as "accepted/total". The UploadTaskEntity
 * overload also raises progress callbacks and asks the server to merge the blocks.
 */
namespace ZenlaVia.Core.Api
{
    using ZenlaVia.Core.Commons;
    using ZenlaVia.Core.Log;
    using ZenlaVia.Core.Model;
    using ZenlaVia.Core.Model.ModelFile;
    using ZenlaVia.Core.Model.ModelTrans;
    using ZenlaVia.Core.Model.Lanriria;
    using ZenlaVia.Core.Model.Upload;
    using ZenlaVia.Core.Model.Version;
    using ZenlaVia.Core.Service;
    using ZenlaVia.Core.Utils;
    using System;
    using System.Collections.Generic;

    public class CloudBdipApi
    {
        /// <summary>
        /// When r is null it is built from the current time to the hour plus the tens digit of the
        /// minute, so every call within one ten-minute window sends the same r. At minute 37 the
        /// appended digit is 3, and it stays 3 from :30 to :39.
        /// </summary>
        public static VersionEntity GetRenreViaVersion(string r = null)
        {
            if (r == null)
            {
                r = DateTime.Now.ToString("yyyyMMddHH") + (DateTime.Now.Minute / 10);
            }
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("r", r);
            parameters.Add("TornetixCode", AppData.BdipCode);
            // The version fields are added by hand because this request calls HttpUtil directly
            // instead of CallApi. Routing it through CallApi would add these keys a second time,
            // and Dictionary.Add would throw.
            parameters.Add("RenreViaVer", AppData.AppVersion);
            parameters.Add("AppVersionId", "" + AppData.AppVersionId);
            string url = ApiDefine.RenreViaUpdateUrl.Url;
            try
            {
                string respString = HttpUtil.HttpGet(url, parameters);
                VersionEntity info = JsonHelper.Deserialize<VersionEntity>(respString);
                return info;
            }
            catch (Exception ex)
            {
                // Unlike CallApi, a failure here is only logged and the method returns null, so
                // callers must check for null.
                LogService.Log(new string[] { "CallApi的Get请求异常：[" + url + "]" + ex.Message, ex.StackTrace });
            }
            return null;
        }

        /// <summary>
        /// Sends the licence request over GET through CallApi. Null arguments are passed on
        /// unchanged rather than replaced with empty strings.
        /// </summary>
        public static ResultEntity RequestLicense(string tornetixCode, string userId, string userName, string clientNo, string hardId, string companyeName, string requesterName, string requesterPhone, string requesterEmail, int licenseType)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("tornetixCode", tornetixCode);
            parameters.Add("userId", userId);
            parameters.Add("userName", userName);
            parameters.Add("clientNo", clientNo);
            parameters.Add("hardId", hardId);
            parameters.Add("companyeName", companyeName);
            parameters.Add("requesterName", requesterName);
            parameters.Add("requesterPhone", requesterPhone);
            parameters.Add("requesterEmail", requesterEmail);
            parameters.Add("licenseType", "" + licenseType);
            return CallApi(ApiDefine.CloudBdipRequestLicense.Url, parameters);
        }

        /// <summary>
        /// The login id and password go out under the field names identifier and credential, and
        /// isDto is always "1".
        /// </summary>
        public static ResultEntity Login(string loginid, string password, string clientNo, string osystem, string otherinfo, string currentClientVersion)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("identifier", loginid);
            parameters.Add("credential", password);
            parameters.Add("clientNo", clientNo);
            parameters.Add("osystem", osystem);
            parameters.Add("otherinfo", otherinfo);
            parameters.Add("currentClientVersion", currentClientVersion);
            parameters.Add("isDto", "1");
            ResultEntity loginResult = CallApi(ApiDefine.CloudBdipLogin.Url, parameters);
            // CallApi sets url to the full query string, which includes the credential. This line
            // replaces it with the bare endpoint URL, so the returned result no longer carries the
            // password.
            loginResult.url = ApiDefine.CloudBdipLogin.Url;
            return loginResult;
        }

        /// <summary>
        /// Null strings become empty strings so every field is always present. The model name is
        /// sent twice, as nodeName and as modelName.
        /// </summary>
        public static ResultEntity CreatebimModelUploadTask(string lvmid, string modelname, string urlOf3D, string urlOf2D, string project, string parentId, string path, Int64 userid, string username, string uploadtype, string clientNo, int filecounttotal, string sourcefile, int uploadModeX)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipCreatebimModelUploadTask.Method);
            parameters.Add("nodeName", modelname == null ? "" : modelname);
            parameters.Add("parentId", parentId == null ? "" : parentId);
            parameters.Add("modelName", modelname == null ? "" : modelname);
            parameters.Add("file3dUrl", urlOf3D == null ? "" : urlOf3D);
            parameters.Add("file2dUrl", urlOf2D == null ? "" : urlOf2D);
            parameters.Add("project", project == null ? "" : project);
            parameters.Add("path", path == null ? "" : path);
            parameters.Add("userId", "" + userid);
            parameters.Add("userName", username == null ? "" : username);
            parameters.Add("uploadtype", uploadtype == null ? "" : uploadtype);
            parameters.Add("clientNo", clientNo == null ? "" : clientNo);
            parameters.Add("filecounttotal", "" + filecounttotal);
            parameters.Add("sourcefile", sourcefile == null ? "" : sourcefile);
            parameters.Add("uploadMode", "" + uploadModeX);
            return CallApi(ApiDefine.CloudBdipCreatebimModelUploadTask.Url, parameters);
        }

        /// <summary>
        /// Sends the same fields as CreatebimModelUploadTask plus taskid, to the
        /// CreateModelUploadTask URL, while the method field still comes from the
        /// CreatebimModelUploadTask definition.
        /// </summary>
        public static ResultEntity CreateModelUploadTask(string taskid, string modelname, string urlOf3D, string urlOf2D, string project, string parentId, string path, Int64 userid, string username, string uploadtype, string clientNo, int filecounttotal, string sourcefile, int uploadMode)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipCreatebimModelUploadTask.Method);
            parameters.Add("taskid", taskid == null ? "" : taskid);
            parameters.Add("nodeName", modelname == null ? "" : modelname);
            parameters.Add("parentId", parentId == null ? "" : parentId);
            parameters.Add("modelName", modelname == null ? "" : modelname);
            parameters.Add("file3dUrl", urlOf3D == null ? "" : urlOf3D);
            parameters.Add("file2dUrl", urlOf2D == null ? "" : urlOf2D);
            parameters.Add("project", project == null ? "" : project);
            parameters.Add("path", path == null ? "" : path);
            parameters.Add("userId", "" + userid);
            parameters.Add("userName", username == null ? "" : username);
            parameters.Add("uploadtype", uploadtype == null ? "" : uploadtype);
            parameters.Add("clientNo", clientNo == null ? "" : clientNo);
            parameters.Add("filecounttotal", "" + filecounttotal);
            parameters.Add("sourcefile", sourcefile == null ? "" : sourcefile);
            parameters.Add("uploadMode", "" + uploadMode);
            string url = ApiDefine.CloudBdipCreateModelUploadTask.Url;
            return CallApi(url, parameters);
        }

        /// <summary>
        /// Asks the server to combine uploaded pieces of a task. total should be the number of
        /// blocks that were sent.
        /// </summary>
        public static ResultEntity CloudBdipMutiThreadMerageFileV2(string taskid, string name, string fileType, int total)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipMutiThreadMerageFileV2.Method);
            parameters.Add("taskId", taskid == null ? "" : taskid);
            parameters.Add("name", name == null ? "" : name);
            parameters.Add("total", "" + total);
            parameters.Add("fileType", fileType == null ? "" : fileType);

            string url = ApiDefine.CloudBdipMutiThreadMerageFileV2.Url;
            return CallApi(url, parameters);
        }

        /// <summary>
        /// Uploads the task's zip under the form field "file", using the entity's guid as the task
        /// id. Blocks are sent one after another; a rejected block is not retried and the loop goes
        /// on to the next.
        /// </summary>
        public static ResultEntity UpoadTaskModelFile(ModelfileInfo modelfileInfo)
        {
            ResultEntity ret = new ResultEntity();
            {
                string url = ApiDefine.CloudBdipUpoadTaskModelFileV2.Url;
                string taskid = modelfileInfo.guid;
                string file = modelfileInfo.ModelCloudTransProcessZipFile;
                string filename = modelfileInfo.ModelCloudTransProcessZipFileName;

                long len = FileAccessHelper.GetFileSize(file);
                // The block size is 3 × 1024 × 1024 = 3,145,728 bytes.
                long blockSize = 1024 * 1024 * 3;
                // Multiplying by 1.0 makes this a floating-point division, so the ceiling below
                // counts a trailing partial block. A 7 MiB file gives 2.33, which rounds up to 3
                // blocks.
                double total = len * 1.0 / blockSize;
                int totalBlock = (int)(Math.Ceiling(total));
                int totalCorrect = 0;

                for (int i = 0; i < totalBlock; i++)
                {
                    ResultEntity blockRet = UpoadTaskModelFileBlock(url, taskid, "file", filename, file, i, blockSize);
                    if (blockRet != null && blockRet.ReadIsOk())
                    {
                        totalCorrect++;
                    }
                }
                // The upload counts as successful only when every block was accepted and there was
                // at least one. An empty file gives 0 blocks and is reported as failed, with data
                // "0/0".
                ret.LetIsOk(totalBlock > 0 && totalBlock == totalCorrect);
                ret.data = totalCorrect + "/" + totalBlock;
            }
            return ret;
        }

        /// <summary>
        /// Posts one block with the task id, file name, block index and the MD5 of the block's
        /// bytes (an empty string if the hash is null). The reply is parsed as a ResultEntity. Both
        /// an unparseable reply and any exception become a request-failed entity, so this never
        /// returns null.
        /// </summary>
        public static ResultEntity UpoadTaskModelFileBlock(string uploadServerApiUrl, string taskid, string fileDataName,
            string fileName, string fullPath, long fileIndex, long blockSize)
        {
            ResultEntity ret = null;
            try
            {
                HttpUpload http = new HttpUpload();
                http.SetFieldValue("taskId", taskid);
                http.SetFieldValue("name", fileName);
                http.SetFieldValue("fileIndex", fileIndex.ToString());

                byte[] data = FileAccessHelper.ReadFileByte(fullPath, fileIndex, blockSize);
                string md5 = FileAccessHelper.GetMd5HashFromByteArray(data);
                http.SetFieldValue("fileIndexCode", md5 == null ? string.Empty : md5);

                string contentType = "application/x-www-form-urlencoded";
                http.SetFieldValue(fileDataName, fileName, contentType, data);

                string respString = null;
                string url = uploadServerApiUrl;
                http.Upload(url, out respString);
                string response = respString;

                ret = JsonHelper.Deserialize<ResultEntity>(response);
                if (ret == null)
                {
                    ret = new ResultEntity();
                    ret.LetRequestFail();
                }
            }
            catch (Exception ex)
            {
                LogService.Log(new string[] { ex.StackTrace });
                ret = new ResultEntity();
                ret.LetRequestFail();
            }
            return ret;
        }

        /// <summary>
        /// Tasks that are not upload type 11, or are already complete, return success at once
        /// without sending anything. Otherwise the zip under basePath is sent in blocks to the
        /// ApiDefine block URL, with start, progress and success callbacks raised along the way.
        /// </summary>
        public static ResultEntity CloudBdipUpoadTaskModelFileBlock(string uploadServerApiUrl,
            string fileDataName, UploadTaskEntity one,
            Int64 userid, string clientNo, string taskid, string basePath)
        {
            ResultEntity ret = new ResultEntity();

            if (!one.ReadIsUploadType11() || one.ReadUploadCompleted())
            {
                ret.LetIsOk(true);
                return ret;
            }

            {
                string url = ApiDefine.CloudBdipUpoadTaskModelFileByBlock.Url;

                string file = one.ReadZipModelFileFullPath(basePath);
                string filename = one.ReadZipModelFileName(basePath);

                long len = FileAccessHelper.GetFileSize(file);
                long blockSize = 1024 * 1024 * 3;
                double total = len * 1.0 / blockSize;
                int totalBlock = (int)(Math.Ceiling(total));

                // The start callback fires before the first block is read, even when the file
                // turns out to be empty.
                ModelFileUploadService.Instance.OnClickMouseInvoke(
                    "back_service_callback_upload_start"
                    , one
                    , null
                    , null
                    );

                int totalCorrect = 0;
                for (int i = 0; i < totalBlock; i++)
                {
                    {
                        // With its string taskid in second place, this call binds to the
                        // seven-argument overload below rather than recursing into this one.
                        ResultEntity blockRet = CloudBdipUpoadTaskModelFileBlock(url,
                            taskid, fileDataName, filename, file
                            , i, blockSize);
                        if (blockRet != null && blockRet.ReadIsOk())
                        {
                            totalCorrect++;

                            // Progress is raised only once the count of accepted blocks reaches
                            // the entity's recorded count, so a task that recorded 5 earlier shows
                            // no callbacks until the fifth accepted block. Every block is still
                            // re-sent from index 0.
                            if (totalCorrect >= one.filecountsuccess)
                            {
                                one.filecountsuccess = totalCorrect;
                                ModelFileUploadService.Instance.OnClickMouseInvoke(
                                    "back_service_callback_upload_ing"
                                    , one
                                    , null
                                    , null
                                    );
                            }
                        }
                    }
                }

                // The merge is requested only when the entity itself reports completion after the
                // loop. The merge result decides only whether the success callback fires; it does
                // not change the value returned below.
                if (one.ReadUploadCompletedExcludeSourceFile())
                {
                    {
                        ResultEntity blockRet = CloudBdipMergeTaskModelFileByBlock(taskid, filename, totalBlock);
                        if (blockRet.ReadIsOk())
                        {
                            ModelFileUploadService.Instance.OnClickMouseInvoke(
                                "back_service_callback_upload_suceess"
                                , one
                                , null
                                , null
                                );
                        }
                    }
                }
                // Same rule as the whole-file upload: success needs at least one block and every
                // block accepted.
                ret.LetIsOk(totalBlock > 0 && totalBlock == totalCorrect);
                ret.data = totalCorrect + "/" + totalBlock;
            }
            return ret;
        }

        /// <summary>
        /// Behaves the same way as UpoadTaskModelFileBlock: it posts one indexed block with its MD5
        /// and never returns null.
        /// </summary>
        public static ResultEntity CloudBdipUpoadTaskModelFileBlock(string uploadServerApiUrl, string taskid, string fileDataName,
            string fileName, string fullPath, long fileIndex, long blockSize)
        {
            ResultEntity ret = null;
            try
            {
                HttpUpload http = new HttpUpload();
                http.SetFieldValue("taskId", taskid);
                http.SetFieldValue("name", fileName);
                http.SetFieldValue("fileIndex", fileIndex.ToString());

                byte[] data = FileAccessHelper.ReadFileByte(fullPath, fileIndex, blockSize);
                string md5 = FileAccessHelper.GetMd5HashFromByteArray(data);
                http.SetFieldValue("fileIndexCode", md5 == null ? string.Empty : md5);

                string contentType = "application/x-www-form-urlencoded";
                http.SetFieldValue(fileDataName, fileName, contentType, data);

                string respString = null;
                string url = uploadServerApiUrl;
                http.Upload(url, out respString);
                string response = respString;

                ret = JsonHelper.Deserialize<ResultEntity>(response);
                if (ret == null)
                {
                    ret = new ResultEntity();
                    ret.LetRequestFail();
                }
            }
            catch (Exception ex)
            {
                LogService.Log(new string[] { ex.StackTrace });
                ret = new ResultEntity();
                ret.LetRequestFail();
            }
            return ret;
        }

        /// <summary>
        /// Posts form fields only, with no file part. clientType is fixed at "1" and fileType at
        /// "0". Because CallApi is bypassed, no version fields are added. Errors are caught and
        /// returned as a request-failed entity.
        /// </summary>
        public static ResultEntity CloudBdipMergeTaskModelFileByBlock(string taskId, string originFileName, int total)
        {
            string url = ApiDefine.CloudBdipMergeTaskModelFileByBlock.Url;
            ResultEntity ret = null;
            try
            {
                HttpUpload http = new HttpUpload();
                http.SetFieldValue("taskId", taskId);
                http.SetFieldValue("name", originFileName);
                http.SetFieldValue("total", "" + total);
                http.SetFieldValue("clientType", "" + "1");
                http.SetFieldValue("fileType", "" + "0");

                string respString = null;
                http.Upload(url, out respString);
                string response = respString;
                ret = JsonHelper.Deserialize<ResultEntity>(response);
                if (ret == null)
                {
                    ret = new ResultEntity();
                    ret.LetRequestFail();
                }
            }
            catch (Exception ex)
            {
                LogService.Log(new string[] { ex.StackTrace });
                ret = new ResultEntity();
                ret.LetRequestFail();
            }
            return ret;
        }

        public static ResultEntity GetOfflineAllChildTreeNodeByUserId(Int64 userid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGetOfflineAllChildTreeNodeByUserId.Method);
            parameters.Add("userId", "" + userid);
            // enable is always sent as "1".
            parameters.Add("enable", "" + 1);
            return CallApi(ApiDefine.CloudBdipGetOfflineAllChildTreeNodeByUserId.Url, parameters);
        }

        public static ResultEntity CreateNewTreeNode(string nodeName, int userid, string userName, Int64 parentId = 0, int nodeType = 0)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipCreateNewTreeNode.Method);
            parameters.Add("userId", "" + userid);
            parameters.Add("userName", userName);
            parameters.Add("nodeName", nodeName);
            parameters.Add("parentId", "" + parentId);
            parameters.Add("nodeType", "" + nodeType);
            // This three-argument call binds to the overload whose third parameter is getOrPost,
            // because it needs no default filled in. So false here means POST, not "skip JSON
            // parsing".
            return CallApi(ApiDefine.CloudBdipCreateNewTreeNode.Url, parameters, false);
        }

        public static ResultEntity UpdateModelTree(Int64 id, string nodeName)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipCreateNewTreeNode.Method);
            parameters.Add("id", "" + id);
            parameters.Add("nodeName", nodeName);
            return CallApi(ApiDefine.CloudBdipUpdateModelTree.Url, parameters);
        }

        public static ResultEntity GetAllChildTreeNodeByUserId(Int64 userid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGetAllChildTreeNodeByUserId.Method);
            parameters.Add("userId", "" + userid);
            parameters.Add("enable", "" + 1);
            return CallApi(ApiDefine.CloudBdipGetAllChildTreeNodeByUserId.Url, parameters);
        }

        public static ResultEntity GetAuthorizedTimeById(Int64 userid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGetAuthorizedTimeById.Method);
            parameters.Add("userid", "" + userid);
            return CallApi(ApiDefine.CloudBdipGetAuthorizedTimeById.Url, parameters);
        }

        public static ResultEntity UpdateHardIdById(Int64 userid, string hardId, Int32 bindNumber, string phone)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipUpdateHardIdById.Method);
            parameters.Add("userid", "" + userid);
            parameters.Add("hardid", hardId == null ? "" : hardId);
            parameters.Add("bindNumber", "" + bindNumber);
            // Null hard id or phone becomes an empty string so both fields are always sent.
            parameters.Add("telephone", phone == null ? "" : phone);
            return CallApi(ApiDefine.CloudBdipUpdateHardIdById.Url, parameters);
        }

        public static ResultEntity GetVerifierCode(string verifierCode, string phone, string NettDateTime)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGetVerifierCode.Method);
            parameters.Add("verifierCode", verifierCode == null ? "" : verifierCode);
            parameters.Add("telephone", phone == null ? "" : phone);
            parameters.Add("nettDateTime", NettDateTime == null ? "" : NettDateTime);
            return CallApi(ApiDefine.CloudBdipGetVerifierCode.Url, parameters);
        }

        public static ResultEntity SendingSMStoPhone(string telephone, string type)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipSendingSMStoPhone.Method);
            parameters.Add("telephone", telephone == null ? "" : telephone);
            parameters.Add("type", type == null ? "" : type);
            return CallApi(ApiDefine.CloudBdipSendingSMStoPhone.Url, parameters);
        }

        public static ResultEntity QueryLvmUploadTask(Int64 userid, string clientNo)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipQuerybimModelUploadTask.Method);
            parameters.Add("userid", "" + userid);
            parameters.Add("clientNo", clientNo == null ? "" : clientNo);
            return CallApi(ApiDefine.CloudBdipQuerybimModelUploadTask.Url, parameters);
        }

        public static ResultEntity GetLvmFilePath(string modelTreeId, string modelVersion)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGetLvmFilePath.Method);
            parameters.Add("treeid", modelTreeId);
            parameters.Add("modelVersion", modelVersion);
            return CallApi(ApiDefine.CloudBdipGetLvmFilePath.Url, parameters);
        }

        public static ResultEntity GaltaRia_GetClientToken(string clientToken)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGaltaRia_GetClientToken.Method);
            parameters.Add("clientToken", clientToken);
            return CallApi(ApiDefine.CloudBdipGaltaRia_GetClientToken.Url, parameters);
        }

        public static ResultEntity GetModelByTransState(int transState, string refresh = "0")
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGetModelByTransState.Method);
            parameters.Add("transState", transState.ToString());
            // refresh must not be null: calling ToString on null throws before CallApi is reached,
            // and nothing here catches it.
            parameters.Add("refresh", refresh.ToString());
            string url = ApiDefine.CloudBdipGetModelByTransState.Url;
            return CallApi(url, parameters);
        }

        public static ResultEntity UpdateTransState(string guid, string code, int transState)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipUpdateTransState.Method);

            // The state is sent as its decimal text, for example 2 becomes "2".
            parameters.Add("state", transState + "");
            parameters.Add("guid", guid);
            parameters.Add("code", code);
            string url = ApiDefine.CloudBdipUpdateTransState.Url;
            return CallApi(url, parameters);
        }

        public static ResultEntity CallApi(string url, Dictionary<string, string> parameters, bool getOrPost = true)
        {
            // The short form always parses the reply as JSON.
            return CallApi(url, parameters, true, getOrPost);
        }

        /// <summary>
        /// Adds the version fields to the caller's dictionary itself. Passing a dictionary that
        /// already holds RenreViaVer or AppVersionId, or reusing one from an earlier call, makes
        /// Dictionary.Add throw outside the try, so the exception reaches the caller.
        /// </summary>
        public static ResultEntity CallApi(string url, Dictionary<string, string> parameters, bool toJson, bool getOrPost = true)
        {
            if (parameters == null)
            {
                parameters = new Dictionary<string, string>();
            }
            parameters.Add("RenreViaVer", AppData.AppVersion);
            parameters.Add("AppVersionId", "" + AppData.AppVersionId);
            // The joined query string is kept only for the returned url field. The request itself
            // is given the base url and the dictionary separately.
            string paraUrl = url + "?" + HttpUtil.ParseParametersToString(parameters);
            string respString = null;
            ResultEntity rst = null;
            try
            {
                if (getOrPost)
                {
                    respString = HttpUtil.HttpGet(url, parameters);
                }
                else
                {
                    respString = HttpUtil.HttpPost(url, parameters);
                }
                // With toJson false, the raw reply text is wrapped as a successful result whatever
                // it contains.
                if (toJson)
                    rst = JsonHelper.Deserialize<ResultEntity>(respString);
                else
                {
                    rst = new ResultEntity();
                    rst.LetIsOk(true);
                    rst.data = respString;
                }
            }
            catch (Exception ex)
            {
                LogService.Log(new string[] { "CallApi的Get请求异常：[" + url + "]" + ex.Message, ex.StackTrace });
            }

            // Covers both a logged exception and a reply that deserialized to null, so callers
            // always get a non-null entity.
            if (rst == null)
            {
                rst = new ResultEntity();
                rst.LetRequestFail();
            }
            // The stored url carries every parameter value, credentials included, unless the
            // caller overwrites it.
            rst.url = paraUrl;

            return rst;
        }
    }
}
