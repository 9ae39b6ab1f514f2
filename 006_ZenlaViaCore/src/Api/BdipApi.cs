/*
 * Wraps the client's calls to the server's HTTP endpoints, and returns every outcome as a
 * ResultEntity. Most methods put a "method" entry and their fields into a fresh string dictionary.
 * They then pass it to CallApi (GET by default) or PostCallApi (POST), and the helpers that follow
 * that route append the app version, send the request through HttpUtil, parse the JSON reply and
 * turn any failure into a failed ResultEntity. The update and config calls put their arguments
 * into the URL path instead. The block upload reads a zip model file in 3 MiB pieces and posts
 * each one with its MD5 through HttpUpload. It reports progress events to ModelFileUploadService
 * and asks the server to merge the pieces. Because the version key is added to the caller's
 * dictionary, a dictionary can be used for only one call.
 */
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Upload;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Utils;
using System;
using System.Collections.Generic;

namespace ZenlaVia.Core.Api
{
    /// <summary>
    /// All members are static, so the class keeps no state of its own; each call builds its own
    /// dictionary and request.
    /// </summary>
    public class BdipApi
    {
        #region 升级 功能

        //所有的应答json 都应该是 
        //{"isok":true, "data":["","",""],"msg":"..."}
        public static ResultEntity LoadBriroRexUpdateList(string bdipCode, int ver1)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            // The arguments become path segments rather than query fields, for example code "ABC"
            // and ver1 3 give Url/Method/ABC/3/index.list. CallApi still appends the version, so
            // the recorded url ends with a query string holding only that key.
            string url = ApiDefine.GetBdipUpdateList.Url + "/" + ApiDefine.GetBdipUpdateList.Method + "/" + bdipCode + "/" + ver1.ToString() + "/" + "index.list" ;
            return CallApi(url, pDic);
        }

        //获取 配置文件的内容
        public static ResultEntity LoadBriroRexConfig(string bdipCode)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            string url = ApiDefine.GetBdipConfig.Url + "/" + ApiDefine.GetBdipConfig.Method + "/" + bdipCode + ".conf";
            return CallApi(url, pDic);
        }
        #endregion

        #region 前置鉴权功能 之 本地服务 监测
        public static ResultEntity CheckLocalServerUrl()
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            // With toJson false, the reply is not parsed as JSON; any reply that arrives without
            // an exception counts as ok, and the raw text goes into data.
            ResultEntity localRe = BdipApi.CallApi(ApiDefine.LocalServerUrlFlag.Url, pDic, false);
            // Narrows the raw-text success: the call counts as ok only if the body is more than 10
            // characters. A reply such as "ok" (2 characters) therefore fails the check even
            // though the request completed.
            localRe.LetIsOk(localRe.ReadIsOk() && localRe.data != null && localRe.data.ToString().Length > 10);
            return localRe;
        }
        #endregion


        #region 前置鉴权功能
        public static ResultEntity Login(String loginid, String password, String clientNo, String osystem, String otherinfo, string currentClientVersion)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.Login.Method);
            pDic.Add("loginid", loginid);
            pDic.Add("password", password);
            pDic.Add("clientNo", clientNo);
            pDic.Add("osystem", osystem);
            pDic.Add("otherinfo", otherinfo);
            pDic.Add("currentClientVersion", currentClientVersion);
            // Sent as POST, so loginid, password and the other fields go in the request body built
            // by HttpUtil.HttpPost.
            ResultEntity loginRe = PostCallApi(ApiDefine.Login.Url, pDic, (int)CallApiEnum.POST);
            // Replaces the url that PostCallApi recorded, which is the endpoint plus every
            // parameter as a query string, password included. The returned result therefore shows
            // only the bare endpoint.
            loginRe.url = ApiDefine.Login.Url;
            return loginRe;
        }


        #endregion


        /// <summary>
        /// 根据 用户ID获取bim360Lmv模型
        /// </summary>
        /// <param name="userid"></param>
        /// <returns></returns>
        public static ResultEntity GetLmvByUserId(long userid)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.GetLmvByUserId.Method);
            pDic.Add("userid", userid + "");
            // This constant is sent on every call; the caller cannot change it.
            pDic.Add("deleted", "1");
            return CallApi(ApiDefine.GetLmvByUserId.Url, pDic);
        }

        //获取 最新的lvm模型地址
        public static ResultEntity GetLvmFilePath(String lmvid, String modelVersion)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.GetLvmFilePath.Method);
            pDic.Add("lmvid", lmvid);
            pDic.Add("modelVersion", modelVersion);
            return CallApi(ApiDefine.GetLvmFilePath.Url, pDic);
        }



        //下载记录， 不完全实现org1文件传输 完全实现bim360版本
        public static ResultEntity AddDownloadRecord(String serialNumber, String userid, String clientNo, String lmvid, String modelVersion, String downloadUrl, String state, String fileCount, string downloadedFile)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.AddDownloadRecord.Method);
            pDic.Add("serialNumber", serialNumber);
            pDic.Add("userid", userid);
            pDic.Add("clientNo", clientNo);
            pDic.Add("lmvid", lmvid);
            pDic.Add("modelVersion", modelVersion);
            pDic.Add("downloadUrl", downloadUrl);
            pDic.Add("state", state);
            pDic.Add("fileCount", fileCount);
            pDic.Add("downloadedFile", downloadedFile);
            return CallApi(ApiDefine.AddDownloadRecord.Url, pDic);
        }

        //下载记录， 不完全实现org1文件传输 完全实现bim360版本
        public static ResultEntity GetDownloadRecord(String serialNumber, String userid, String clientNo)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.GetDownloadRecord.Method);
            pDic.Add("serialNumber", serialNumber);
            pDic.Add("userid", userid);
            pDic.Add("clientNo", clientNo);
            return CallApi(ApiDefine.GetDownloadRecord.Url, pDic);
        }


        #region 上传管理器

        //根据uerid获取有上传权限的project
        public static ResultEntity GetUserProjects(long userid)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.GetUserProjects.Method);
            pDic.Add("userid", userid + "");

            return CallApi(ApiDefine.GetUserProjects.Url, pDic);
        }
        #endregion


        /// <summary>
        /// 创建一个lvm上传的 任务
        /// </summary>
        /// <param name="userid"></param>
        /// <param name="modelname"></param>
        /// <param name="urlOf3D"></param>
        /// <param name="urlOf2D"></param>
        /// <param name="project"></param>
        /// <param name="treeid"></param>
        /// <param name="path"></param>
        /// <returns></returns>
        public static ResultEntity CreateLvmUploadTask(string updateLvmid, string modelname, string urlOf3D, string urlOf2D
            , string project, string treeid, string path, long userid, string username, string uploadtype, string clientNo, int filecounttotal, int filecountsuccess, string sourcefile, int uploadMode)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.CreateLvmUploadTask.Method);
            // Each null string is sent as an empty string, so every key always appears in the
            // request; the numeric fields are turned into text with + "".
            pDic.Add("updateLvmid", updateLvmid ?? "");
            pDic.Add("modelname", modelname ?? "");
            pDic.Add("urlOf3D", urlOf3D ?? "");
            pDic.Add("urlOf2D", urlOf2D ?? "");
            pDic.Add("project", project ?? "");
            pDic.Add("treeid", treeid ?? "");
            pDic.Add("path", path ?? "");
            pDic.Add("userid", userid + "");
            pDic.Add("username", username ?? "");
            pDic.Add("uploadtype", uploadtype ?? "");
            pDic.Add("clientNo", clientNo ?? "");
            pDic.Add("filecounttotal", filecounttotal + "");
            pDic.Add("filecountsuccess", filecountsuccess + "");
            pDic.Add("sourcefile", sourcefile ?? "");
            pDic.Add("uploadMode", uploadMode + "");



            // This overload posts all 15 fields, including sourcefile and uploadMode. The
            // 13-argument overload below sends the same endpoint a GET without those two fields.
            return PostCallApi(ApiDefine.CreateLvmUploadTask.Url, pDic, (int)CallApiEnum.POST);//7.12 需要使用post
        }

        //确认当前用户在指定项目有 创建、编辑权限
        public static ResultEntity GetUserProjectModelTree(long userid, int projectid)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.GetUserProjectModelTree.Method);
            pDic.Add("userid", userid + "");
            pDic.Add("projectid", projectid + "");
            return CallApi(ApiDefine.GetUserProjectModelTree.Url, pDic);
        }

        //获取 当前用户有权限的管理者 授权模式
        public static ResultEntity ModelAuthority_selectGlobalAuthority(string projectid, long userids, string authority = "create", string type = "1")
        {
            // With the default arguments, the call asks about the "create" authority with type
            // "1"; userids is a single long sent as text.
            Dictionary<string, string> pDic = new Dictionary<string, string>();
            pDic.Add("method", ApiDefine.ModelAuthority_selectGlobalAuthority.Method);
            pDic.Add("userids", userids + "");
            pDic.Add("projectid", projectid ?? "");
            pDic.Add("authority", authority);//进度传编辑
            pDic.Add("type", type);
            return CallApi(ApiDefine.ModelAuthority_selectGlobalAuthority.Url, pDic);
        }


        /// <summary>
        /// C# tells this overload apart from the 15-argument one by its argument count. It takes an
        /// int userid and uses CallApi, so the request is a GET rather than a POST.
        /// </summary>
        public static ResultEntity CreateLvmUploadTask(string updateLvmid, string modelname, string urlOf3D, string urlOf2D
            , string project, string treeid, string path, int userid, string username, string uploadtype, string clientNo, int filecounttotal, int filecountsuccess)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.CreateLvmUploadTask.Method);
            pDic.Add("updateLvmid", updateLvmid ?? "");
            pDic.Add("modelname", modelname ?? "");
            pDic.Add("urlOf3D", urlOf3D ?? "");
            pDic.Add("urlOf2D", urlOf2D ?? "");
            pDic.Add("project", project ?? "");
            pDic.Add("treeid", treeid ?? "");
            pDic.Add("path", path ?? "");
            pDic.Add("userid", userid + "");
            pDic.Add("username", username ?? "");
            pDic.Add("uploadtype", uploadtype ?? "");
            pDic.Add("clientNo", clientNo ?? "");
            pDic.Add("filecounttotal", filecounttotal + "");
            pDic.Add("filecountsuccess", filecountsuccess + "");
            return CallApi(ApiDefine.CreateLvmUploadTask.Url, pDic);
        }

        //查询当前客户端是否还有 之前的 上传临时任务
        public static ResultEntity QueryLvmUploadTask(long userid, string clientNo)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.QueryLvmUploadTask.Method);
            pDic.Add("userid", userid + "");
            pDic.Add("clientNo", clientNo ?? "");
            return CallApi(ApiDefine.QueryLvmUploadTask.Url, pDic);
        }

        //更新进度
        public static ResultEntity UpdateLvmUploadTask(string taskid, int userid, string clientNo, int filecounttotal, int filecountsuccess)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.UpdateLvmUploadTask.Method);
            pDic.Add("taskid", taskid ?? "");
            pDic.Add("userid", userid + "");
            pDic.Add("clientNo", clientNo ?? "");
            pDic.Add("filecounttotal", filecounttotal + "");
            pDic.Add("filecountsuccess", filecountsuccess + "");
            return CallApi(ApiDefine.UpdateLvmUploadTask.Url, pDic);
        }


        #region 菜单管理器
        //为用户增加一个新目录 菜单项
        public static ResultEntity AddTreeMenu(String name, String projectid, int userid, String userName, String list = "", String cost = "")
        {
            Dictionary<String, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.AddTreeMenu.Method);
            pDic.Add("userId", userid + "");
            pDic.Add("userName", userName);
            pDic.Add("name", name);
            pDic.Add("projectid", projectid);
            pDic.Add("list", list);
            pDic.Add("cost", cost);

            //目录添加 只是给 目录树创建一个引用

            return CallApi(ApiDefine.AddTreeMenu.Url, pDic, false);
        }

        public static ResultEntity EditTree(long id,String name,bool moxing =true)
        {
            Dictionary<String, string> pDic = new Dictionary<string, string>();
            pDic.Add("method", ApiDefine.EditTree.Method);
            pDic.Add("id", id + "");
            pDic.Add("name", name);
            // Writes the flag as lowercase "true" or "false", not as bool.ToString's "True" or
            // "False".
            pDic.Add("moxing", moxing?"true":"false");

            return CallApi(ApiDefine.EditTree.Url, pDic, false);
        }

        #endregion

        #region 上传和 合并文件

        public static ResultEntity UpoadTaskModelFileBlock(string uploadServerApiUrl, string fileDataName, UploadTaskEntity one, long userid, string clientNo, string taskid, String basePath)
        {
            ResultEntity res = new ResultEntity();
            // Returns success without any upload when the task is not type 11 or is already
            // complete, so callers can run this on every task.
            if (!one.ReadIsUploadType11() || one.ReadUploadCompleted())
            {
                res.LetIsOk(true);
                return res;//不需要合并
            }
            string url = ApiDefine.UpoadTaskModelFileByBlock.Url + "?method=" + ApiDefine.UpoadTaskModelFileByBlock.Method;
            string filePath = one.ReadZipModelFileFullPath(basePath);
            string fileName = one.ReadZipModelFileName(basePath);

            long fileSize = FileAccessHelper.GetFileSize(filePath);
            // Block size is 3 * 1024 * 1024 = 3145728 bytes. This value is used both to read the
            // file and to count the blocks.
            long blockSize = 3 * 1024 * 1024;
            double tmpBlock = (double)fileSize / (double)blockSize;
            // The count rounds up, so a partial last block is still counted. For example, a
            // 7340032-byte file gives 2.33, which becomes 3 blocks. An empty file gives 0 blocks,
            // so the loop does not run and the result at the end is a failure.
            int blockCount = (int)Math.Ceiling(tmpBlock);//分块总数
            // The start event fires before any block is sent, and the task object is passed so
            // listeners can read its fields.
            ModelFileUploadService.Instance.OnClickMouseInvoke("back_service_callback_upload_start", one);

            ResultEntity subRes;
            int ok = 0;
            // Blocks are sent one after another in index order. A block that fails is not retried;
            // the loop moves on, so ok can end up lower than blockCount.
            for (int fileIndex = 0; fileIndex < blockCount; fileIndex++)
            {
                // The seven-argument overload is chosen by argument count, and the int fileIndex
                // widens to long. That overload never returns null, so the null test is only a
                // guard.
                subRes = UpoadTaskModelFileBlock(url, taskid, fileDataName, fileName, filePath, fileIndex, blockSize);
                if (subRes != null && subRes.ReadIsOk())
                {
                    ok++;
                    if (ok >= one.filecountsuccess) {//因为上面会自动加1, 这里不能加1， 所以只能判断 当前最大值 用于更新ui
                        one.filecountsuccess = ok;
                        ModelFileUploadService.Instance.OnClickMouseInvoke("back_service_callback_upload_ing", one);
                    }

                   
                }
            }

            // The merge request depends on the task's own completion check, not on ok. The success
            // event fires only when the merge result is ok.
            if (one.ReadUploadCompletedExcludeSourceFile())
            {
                // blockCount is sent as splitTotal, so the server is told the full number of
                // blocks, not just the ones that uploaded.
                subRes = MergeTaskModelFileByBlock(taskid, fileName, blockCount);
                if (subRes.ReadIsOk())
                {
                    ModelFileUploadService.Instance.OnClickMouseInvoke("back_service_callback_upload_suceess", one);
                }
            }


            // The returned flag reflects only the block uploads: it is true only when at least one
            // block exists and every block succeeded. The merge outcome does not change it.
            res.LetIsOk(blockCount > 0 && blockCount == ok);
            // Reports progress as successes over total, for example "2/3" when one of three blocks
            // failed.
            res.data = ok + "/" + blockCount;
            return res;
        }

        //完成文件分块 上传
        public static ResultEntity UpoadTaskModelFileBlock(string uploadServerApiUrl, string taskid, string fileDataName, string fileName, string fullPath, long fileIndex, long blockSize)
        {
            ResultEntity res = null;
            try
            {
                HttpUpload hu = new HttpUpload();

                // Each block is tagged with the task, the original file name and its index, so
                // blocks that arrive in any order can be told apart.
                hu.SetFieldValue("taskId", taskid);
                hu.SetFieldValue("originFileName", fileName);
                hu.SetFieldValue("fileIndex", fileIndex + "");

                //计算 指定位置的 分块的MD5 字符串
                byte[] fileByteData = FileAccessHelper.ReadFileByte(fullPath, fileIndex, blockSize);

                //md5HashIndex
                string md5Index = FileAccessHelper.GetMd5HashFromByteArray(fileByteData);
                // The MD5 is computed over only this block's bytes, and a null hash is sent as an
                // empty string.
                hu.SetFieldValue("fileIndexCode", md5Index == null ? string.Empty : md5Index);//File指纹索引

                string contentType = "application/x-www-form-urlencoded";//直接上传二进制文件流
                // The block's bytes are attached under the caller-chosen field name, with the
                // original file name.
                hu.SetFieldValue(fileDataName, fileName, contentType, fileByteData);

                string foo = null;
                string url = uploadServerApiUrl;
                hu.Upload(url, out foo);
                string resStr = foo;
                // A reply that cannot be turned into a ResultEntity becomes a request failure.
                // Together with the catch below, this means the method never returns null.
                res = JsonHelper.Deserialize<ResultEntity>(resStr);
                if (res == null)
                {
                    res = new ResultEntity();
                    res.LetRequestFail();
                }
            }
            catch (Exception e)
            {
                // Only the stack trace is logged; the exception is not rethrown, and the caller
                // gets a failed result instead.
                LogService.Log(e.StackTrace);
                res = new ResultEntity();
                res.LetRequestFail();
            }

            return res;
        }

        /// <summary>
        /// 整合 小文件分块
        /// </summary>
        /// <param name="taskId"></param>
        /// <param name="originFileName"></param>
        /// <param name="splitTotal"></param>
        /// <returns></returns>
        public static ResultEntity MergeTaskModelFileByBlock(String taskId, string originFileName, int splitTotal)
        {
            // The method name goes into the query string, and the other fields are sent by
            // HttpUpload.
            string url = ApiDefine.MergeTaskModelFileByBlock.Url + "?method=" + ApiDefine.MergeTaskModelFileByBlock.Method;
            ResultEntity res = null;
            try
            {
                HttpUpload hu = new HttpUpload();
                hu.SetFieldValue("taskId", taskId);
                hu.SetFieldValue("originFileName", originFileName);
                hu.SetFieldValue("splitTotal", splitTotal + "");
                // clientType "1" and fileType "0" are fixed on every merge request.
                hu.SetFieldValue("clientType", "1");


                hu.SetFieldValue("fileType", "0");

                string foo = null;
                hu.Upload(url, out foo);
                string resStr = foo;

                res = JsonHelper.Deserialize<ResultEntity>(resStr);
                if (res == null)
                {
                    res = new ResultEntity();
                    res.LetRequestFail();
                }
            }
            catch (Exception e)
            {
                // Same handling as the block upload: the stack trace is logged, and the caller
                // gets a failed result rather than an exception.
                LogService.Log(e.StackTrace);
                res = new ResultEntity();
                res.LetRequestFail();
            }

            return res;
        }


        #endregion


        #region CallApi
        /// <summary>
        /// The numeric values match the int getOrPost arguments below, which compare against them
        /// after a cast to int.
        /// </summary>
        public enum CallApiEnum
        {
            PUT = 3,
            POST = 2,
            GET = 1
        }

        /// <summary>
        /// 默认返回的数据都是json格式
        /// </summary>
        /// <param name="url"></param>
        /// <param name="parameters"></param>
        /// <param name="getOrPost">3是put请求 2是post请求 1是get请求 默认是2</param>
        /// <returns></returns>
        public static ResultEntity PostCallApi(string url, Dictionary<string, string> parameters, int getOrPost = (int)CallApiEnum.POST)
        {
            // Forwards with toJson true, so the reply is expected to be a ResultEntity JSON
            // object.
            return PostCallApi(url, parameters, true, getOrPost);
        }
        public static ResultEntity PostCallApi(string url, Dictionary<string, string> parameters, bool toJson, int getOrPost = (int)CallApiEnum.POST)
        {
            // A null dictionary is replaced with an empty one, so the version key can always be
            // added.
            if (parameters == null)
            {
                parameters = new Dictionary<string, string> { };
            }
            // Dictionary.Add throws when the key already exists. Passing in the same dictionary a
            // second time therefore throws before the try block, and that exception reaches the
            // caller.
            parameters.Add("RenreViaVer", AppData.AppVersion);
            // getUrl is only a record of the request for the result's url field. The request
            // itself is sent with url and parameters passed separately.
            string getUrl = url + "?" + HttpUtil.ParseParametersToString(parameters);

            string resStr = null;
            ResultEntity resEntity = null;
            try
            {
                // If getOrPost matches none of the three values, no request is sent and resStr
                // stays null. The result then comes from deserializing null, or with toJson false
                // it is ok with null data.
                if (getOrPost == (int)CallApiEnum.GET)
                {
                    resStr = HttpUtil.HttpGet(url, parameters);
                }
                else if (getOrPost == (int)CallApiEnum.POST)
                {
                    resStr = HttpUtil.HttpPost(url, parameters);
                }
                else if (getOrPost == (int)CallApiEnum.PUT)
                {
                    // PUT is mapped to HttpUtil.HttpPostData with an extra argument of 30000.
                    resStr = HttpUtil.HttpPostData(url, parameters, 30 * 1000);
                }
                if (toJson)
                    resEntity = JsonHelper.Deserialize<ResultEntity>(resStr);
                else
                {
                    // Without JSON parsing, any reply that completes is marked ok, whatever its
                    // content.
                    resEntity = new ResultEntity();
                    resEntity.LetIsOk(true);
                    resEntity.data = resStr;
                }

            }
            catch (Exception e)
            {
                // The exception is swallowed after logging; resEntity stays null and becomes a
                // failure result below.
                LogService.Log("CallApi的Get请求异常：[" + url + "]" + e.Message, e.StackTrace);
            }
            // This step makes sure the method never returns null: a parse that gives null and a
            // caught exception both end up here as a request failure.
            if (resEntity == null)
            {
                resEntity = new ResultEntity();
                resEntity.LetRequestFail();
            }
            // Set on both success and failure, so a caller can see which endpoint and parameters
            // produced the result.
            resEntity.url = getUrl;
            return resEntity;
        }

        /// <summary>
        /// 默认返回的数据都是json格式
        /// </summary>
        /// <param name="url"></param>
        /// <param name="parameters"></param>
        /// <param name="getOrPost">3是put请求 2是post请求 1是get请求 默认是1</param>
        /// <returns></returns>
        public static ResultEntity CallApi(string url, Dictionary<string, string> parameters, int getOrPost = (int)CallApiEnum.GET)
        {
            // Forwards with toJson true; the default method here is GET, unlike PostCallApi, whose
            // default is POST.
            return CallApi(url, parameters, true, getOrPost);
        }
        public static ResultEntity CallApi(string url, Dictionary<string, string> parameters, bool toJson, int getOrPost = (int)CallApiEnum.GET)
        {
            // The body of this method matches PostCallApi step for step; only the default
            // getOrPost differs between the public overloads.
            if (parameters == null)
            {
                parameters = new Dictionary<string, string> { };
            }
            // Same rule as the POST path: this mutates the caller's dictionary, and a second call
            // with it throws on the existing "RenreViaVer" key. This line runs before the try
            // block, so that exception reaches the caller.
            parameters.Add("RenreViaVer", AppData.AppVersion);
            // Built after the version key is added, so the recorded url always ends with
            // RenreViaVer.
            string getUrl = url + "?" + HttpUtil.ParseParametersToString(parameters);

            string resStr = null;
            ResultEntity resEntity = null;
            try
            {
                // Any getOrPost value other than 1, 2 or 3 sends no request, as in PostCallApi.
                if (getOrPost == (int)CallApiEnum.GET)
                {
                    resStr = HttpUtil.HttpGet(url, parameters);
                }
                else if (getOrPost == (int)CallApiEnum.POST)
                {
                    resStr = HttpUtil.HttpPost(url, parameters);
                }
                else if (getOrPost == (int)CallApiEnum.PUT)
                {
                    resStr = HttpUtil.HttpPostData(url, parameters, 30 * 1000);
                }
                if (toJson)
                    resEntity = JsonHelper.Deserialize<ResultEntity>(resStr);
                else
                {
                    resEntity = new ResultEntity();
                    resEntity.LetIsOk(true);
                    resEntity.data = resStr;
                }

            }
            catch (Exception e)
            {
                // Logged and swallowed, so a network or parse failure becomes the failure result
                // set below.
                LogService.Log("CallApi的Get请求异常：[" + url + "]" + e.Message, e.StackTrace);
            }
            // This step makes sure the method never returns null, whether the parse gave null or
            // an exception was caught.
            if (resEntity == null)
            {
                resEntity = new ResultEntity();
                resEntity.LetRequestFail();
            }
            // Records the endpoint together with every parameter, including the version key, as a
            // query string.
            resEntity.url = getUrl;
            return resEntity;
        }

        /// <summary>
        /// 默认返回的数据都是json格式
        /// </summary>
        /// <param name="url"></param>
        /// <param name="parameters"></param>
        /// <returns></returns>
        public static ResultEntity GetApi(string url, Dictionary<string, string> parameters, int getOrPost = (int)CallApiEnum.POST)
        {
            // Despite its name, this method's default is POST; it just forwards to CallApi with
            // that method.
            return CallApi(url, parameters, true, getOrPost);
        }
        #endregion

        /// <summary>
        /// 创建\上传\编辑用户树菜单
        /// </summary>
        /// <param name="jsonStr"></param>
        /// <param name="rootTreeMenu">根节点名称</param>
        /// <returns></returns>
        public static ResultEntity CreateTreeMenuGroup(string jsonStr, string rootTreeMenu)
        {
            Dictionary<string, string> pDic = new Dictionary<string, string> { };
            pDic.Add("method", ApiDefine.CreateTreeMenuGroup.Method);
            // The tree data goes as one JSON string field; a null is sent as an empty string.
            pDic.Add("treeMenuInfo", jsonStr ?? "");
            pDic.Add("rootTreeMenu", rootTreeMenu ?? "");
            // Goes through GetApi with no method given, so this request is sent as a POST.
            return GetApi(ApiDefine.CreateTreeMenuGroup.Url, pDic);
        }

    }
}
