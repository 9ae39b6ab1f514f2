/*
 * Wraps the cloud platform's HTTP endpoints as static methods. Each method fills a string
 * dictionary with request fields and passes it to CallApi with an endpoint from ApiDefine. CallApi
 * adds the client version, sends the request as GET or POST through HttpUtil, and turns the reply
 * into a ResultEntity, either by JSON deserialization or by wrapping the raw text. Exceptions from
 * the request step are logged and replaced by a result marked as a failed request. Every returned
 * result carries a request URL in its url field.
 */
using System;
using System.Collections.Generic;
using RenreVia.BimEngine.Navisworks.Core.Model;
using RenreVia.BimEngine.Navisworks.Utility;
using RenreVia.BimEngine.Navisworks.Properties;

namespace RenreVia.BimEngine.Navisworks.Core.Api
{
    public class CloudBdipApi
    {
        /// <summary>
        /// 请求license
        /// </summary>
        /// <param name="tornetixCode"></param>
        /// <param name="userId"></param>
        /// <param name="userName"></param>
        /// <param name="clientNo"></param>
        /// <param name="hardId"></param>
        /// <param name="companyName"></param>
        /// <param name="requesterName"></param>
        /// <param name="requesterPhone"></param>
        /// <param name="requesterEmail"></param>
        /// <returns></returns>
        public static ResultEntity RequestLicense(string tornetixCode, string userId, string userName, string clientNo, string hardId, string companyName, string requesterName, string requesterPhone, string requesterEmail)
        {
            // Fields are added without null checks, unlike the later methods that replace null
            // with an empty string.
            Dictionary<string, string> parameters = new Dictionary<string, string>();

            parameters.Add("tornetixCode", tornetixCode);
            parameters.Add("userId", userId);
            parameters.Add("userName", userName);
            parameters.Add("clientNo", clientNo);
            parameters.Add("hardId", hardId);
            parameters.Add("companyName", companyName);
            parameters.Add("requesterName", requesterName);
            parameters.Add("requesterPhone", requesterPhone);
            parameters.Add("requesterEmail", requesterEmail);

            // Goes through the default overload, so the request is a GET and the reply is parsed
            // as JSON.
            return CallApi(ApiDefine.CloudTornetixRequestLicense.Url, parameters);
        }
        /// <summary>
        /// 登录
        /// </summary>
        /// <param name="loginid"></param>
        /// <param name="password"></param>
        /// <param name="clientNo"></param>
        /// <param name="osystem"></param>
        /// <param name="otherinfo"></param>
        /// <param name="currentClientVersion"></param>
        /// <returns></returns>
        public static ResultEntity Login(string loginid, string password, string clientNo, string osystem, string otherinfo, string currentClientVersion)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            // The login id and password travel under the field names identifier and credential.
            parameters.Add("identifier", loginid);
            parameters.Add("credential", password);
            parameters.Add("clientNo", clientNo);
            parameters.Add("osystem", osystem);
            parameters.Add("otherinfo", otherinfo);
            parameters.Add("currentClientVersion", currentClientVersion);
            //旧的接口 传参为1 表示返回完整格式
            parameters.Add("isDto", "1");
            // A GET with JSON parsing, since no method flag is passed.
            ResultEntity loginResult = CallApi(ApiDefine.CloudTornetixLogin.Url, parameters);
            // Replaces the url that CallApi stored, which held the full query string, with the
            // bare endpoint address.
            loginResult.url = ApiDefine.CloudTornetixLogin.Url;
            return loginResult;
        }

        /// <summary>
        /// 跳转相关页面得到url
        /// </summary>
        /// <returns></returns>
        public static ResultEntity GotoModelPageUrl(string loginid, string password, string userId, string treeId)
        {
            // Sent as a GET; the reply is parsed as JSON and returned as is.
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("identifier", loginid);
            parameters.Add("credential", password);
            parameters.Add("treeId", treeId);
            return CallApi(ApiDefine.CloudTornetixGotoModelPage.Url, parameters);
        }



        /// <summary>
        /// 创建模型上传任务
        /// </summary>
        /// <param name="modelname"></param>
        /// <param name="urlOf3D"></param>
        /// <param name="urlOf2D"></param>
        /// <param name="project"></param>
        /// <param name="parentId"></param>
        /// <param name="path"></param>
        /// <param name="userid"></param>
        /// <param name="username"></param>
        /// <param name="uploadtype"></param>
        /// <param name="clientNo"></param>
        /// <param name="filecounttotal"></param>
        /// <param name="sourcefile"></param>
        /// <returns></returns>
        public static ResultEntity CreatebimModelUploadTask(string lvmid, string modelname, string urlOf3D, string urlOf2D, string project, string parentId, string path, int userid, string username, string uploadtype, string clientNo, int filecounttotal, string sourcefile, int uploadMode)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            // The method name from ApiDefine travels as an ordinary field next to the data.
            parameters.Add("method", ApiDefine.CloudTornetixCreatebimModelUploadTask.Method);
            // The model name is sent twice, as nodeName and as modelName. Every string field falls
            // back to an empty string when null.
            parameters.Add("nodeName", modelname ?? "");
            parameters.Add("parentId", parentId ?? "");
            parameters.Add("modelName", modelname ?? "");
            parameters.Add("file3dUrl", urlOf3D ?? "");
            parameters.Add("file2dUrl", urlOf2D ?? "");
            parameters.Add("project", project ?? "");
            parameters.Add("path", path ?? "");
            // Numbers go as decimal text, e.g. userid 42 becomes "42".
            parameters.Add("userId", userid.ToString());
            parameters.Add("userName", username ?? "");
            parameters.Add("uploadtype", uploadtype ?? "");
            parameters.Add("clientNo", clientNo ?? "");
            parameters.Add("filecounttotal", filecounttotal.ToString());
            parameters.Add("sourcefile", sourcefile ?? "");
            // uploadMode goes as its integer text, e.g. 4 becomes "4".
            parameters.Add("uploadMode", uploadMode.ToString());
            return CallApi(ApiDefine.CloudTornetixCreatebimModelUploadTask.Url, parameters);
        }

        /// <summary>
        /// 获取离线模型树
        /// </summary>
        /// <param name="userid"></param>
        /// <returns></returns>
        public static ResultEntity GetOfflineAllChildTreeNodeByUserId(int userid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudTornetixGetOfflineAllChildTreeNodeByUserId.Method);
            parameters.Add("userId", userid.ToString());
            //是否需要激活的,0不需要
            parameters.Add("enable", "1");
            return CallApi(ApiDefine.CloudTornetixGetOfflineAllChildTreeNodeByUserId.Url, parameters);
        }

        /// <summary>
        /// 模型树节点新建
        /// </summary>
        /// <param name="nodeName"></param>
        /// <param name="parentId"></param>
        /// <param name="nodeType"></param>
        /// <returns></returns>
        public static ResultEntity CreateNewTreeNode(string nodeName, int userid, string userName, long parentId = 0, int nodeType = 0)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudTornetixCreateNewTreeNode.Method);
            parameters.Add("userId", userid.ToString());
            parameters.Add("userName", userName);
            parameters.Add("nodeName", nodeName);
            // parentId and nodeType both default to 0 and are then sent as "0".
            parameters.Add("parentId", parentId.ToString());
            parameters.Add("nodeType", nodeType.ToString());
            // Passing false binds to the three-argument overload, because C# prefers the candidate
            // that needs no default value filled in. Its last parameter is getOrPost, so this is a
            // POST, and the reply is still parsed as JSON.
            return CallApi(ApiDefine.CloudTornetixCreateNewTreeNode.Url, parameters, false);
        }

        /// <summary>
        /// 模型树节点编辑
        /// </summary>
        /// <param name="nodeName"></param>
        /// <returns></returns>
        public static ResultEntity UpdateModelTree(long id, string nodeName)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();

            //模型权限用的接口
            parameters.Add("method", ApiDefine.CloudTornetixCreateNewTreeNode.Method);

            // Only the id and the new name are sent besides the method field.
            parameters.Add("id", id.ToString());
            parameters.Add("nodeName", nodeName);

            // true keeps the GET.
            return CallApi(ApiDefine.CloudTornetixUpdateModelTree.Url, parameters, true);
        }

        /// <summary>
        /// 请求模型树
        /// </summary>
        /// <returns></returns>
        public static ResultEntity GetAllChildTreeNodeByUserId(long userid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudTornetixGetAllChildTreeNodeByUserId.Method);
            parameters.Add("userId", userid.ToString());
            // Same enable=1 flag as the offline tree request, but with a long user id and an
            // explicit GET.
            parameters.Add("enable", "1");
            return CallApi(ApiDefine.CloudTornetixGetAllChildTreeNodeByUserId.Url, parameters, true);
        }

        /// <summary>
        /// 获取授权使用时间,到期时间
        /// </summary>
        /// <param name="userid"></param>
        /// <returns></returns>
        public static ResultEntity GetAuthorizedTimeById(long userid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudTornetixGetAuthorizedTimeById.Method);
            // This endpoint takes the lower-case field name userid, unlike userId in the tree-node
            // calls.
            parameters.Add("userid", userid.ToString());
            return CallApi(ApiDefine.CloudTornetixGetAuthorizedTimeById.Url, parameters, true);
        }

        /// <summary>
        /// 绑定硬件编号接口
        /// </summary>
        /// <returns></returns>
        public static ResultEntity UpdateHardIdById(long userid, string hardId, int bindNumber)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudTornetixUpdateHardIdById.Method);
            parameters.Add("userid", userid.ToString());
            // A null hardId is sent as an empty string; bindNumber goes as decimal text.
            parameters.Add("hardid", hardId ?? "");
            parameters.Add("bindNumber", bindNumber.ToString());
            return CallApi(ApiDefine.CloudTornetixUpdateHardIdById.Url, parameters, true);
        }

        /// <summary>
        /// 发送验证码
        /// </summary>
        /// <param name="telephone"></param>
        /// <param name="type"></param>
        /// <returns></returns>
        public static ResultEntity SendingSMStoPhone(string telephone, string type)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudTornetixSendingSMStoPhone.Method);
            parameters.Add("telephone", telephone ?? "");
            parameters.Add("type", type ?? "");
            return CallApi(ApiDefine.CloudTornetixSendingSMStoPhone.Url, parameters, true);
        }

        /// <summary>
        /// 获取验证码
        /// </summary>
        /// <param name="verifierCode"></param>
        /// <param name="phone"></param>
        /// <param name="NettDateTime"></param>
        /// <returns></returns>
        public static ResultEntity GetVerifierCode(string verifierCode, string phone, string NettDateTime)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudTornetixGetVerifierCode.Method);
            parameters.Add("verifierCode", verifierCode ?? "");
            parameters.Add("telephone", phone ?? "");
            //填表事件
            parameters.Add("nettDateTime", NettDateTime ?? "");
            return CallApi(ApiDefine.CloudTornetixGetVerifierCode.Url, parameters, true);
        }

        /// <summary>
        /// 获取模型上传任务
        /// </summary>
        /// <param name="userid"></param>
        /// <param name="clientNo"></param>
        /// <returns></returns>
        public static ResultEntity QueryLvmUploadTask(long userid, string clientNo)
        {
            // Mirrors QueryLvmUploadTask in BdipApi but with a long user id and the cloud endpoint
            // from ApiDefine.
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudTornetixQuerybimModelUploadTask.Method);
            parameters.Add("userid", userid.ToString());
            parameters.Add("clientNo", clientNo ?? "");
            return CallApi(ApiDefine.CloudTornetixQuerybimModelUploadTask.Url, parameters, true);
        }

        /// <summary>
        /// 根据模型id获取模型文件列表
        /// </summary>
        /// <param name="modelTreeId"></param>
        /// <param name="modelVersion"></param>
        /// <returns></returns>
        public static ResultEntity GetLvmFilePath(string modelTreeId, string modelVersion)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudTornetixGetLvmFilePath.Method);
            // Tree id and version are added without null checks.
            parameters.Add("treeid", modelTreeId);
            parameters.Add("modelVersion", modelVersion);
            return CallApi(ApiDefine.CloudTornetixGetLvmFilePath.Url, parameters, true);
        }

        public static ResultEntity GaltaRia_GetClientToken(string clientToken)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudTornetixGaltaRia_GetClientToken.Method);
            parameters.Add("clientToken", clientToken);
            return CallApi(ApiDefine.CloudTornetixGaltaRia_GetClientToken.Url, parameters, true);
        }

        public static ResultEntity CheckModelTrans(long userid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            // The plain id goes in u, and the output of StringUtil.EncryptUserIdWithMD5 on that
            // same text goes in t. For userid 42 the server gets u=42 and a t derived from "42".
            string u = userid.ToString();
            parameters.Add("u", u);
            parameters.Add("t", StringUtil.EncryptUserIdWithMD5(u));
            // false selects a POST, and the reply is parsed as JSON.
            return CallApi(ApiDefine.CloudTornetixCheckModelTrans.Url, parameters, false);
        }

        #region 底层执行接口



        /// <summary>
        /// post 调用
        /// </summary>
        /// <param name="url"></param>
        /// <param name="parameters"></param>
        /// <returns></returns>
        public static ResultEntity CallApi(string url, Dictionary<string, string> parameters, bool getOrPost = true)
        {
            // Always parses as JSON; getOrPost true means GET and false means POST.
            return CallApi(url, parameters, true, getOrPost);
        }

        /// <summary>
        /// post 调用
        /// </summary>
        /// <param name="url"></param>
        /// <param name="parameters"></param>
        /// <returns></returns>
        public static ResultEntity CallApi(string url, Dictionary<string, string> parameters, bool toJson, bool getOrPost = true)
        {
            // A null dictionary is replaced, so the version field can still be added.
            if (parameters == null)
            {
                parameters = new Dictionary<string, string>();
            }

            // Add throws if the caller has already put MasterNavVer in the dictionary. This
            // happens before the try, so that exception reaches the caller. The caller's
            // dictionary is also changed in place.
            parameters.Add("MasterNavVer", Settings.Default.AppVersion);

            // The debug URL is built after the version field is added, from all fields as they
            // stand.
            var debugUrl = url + "?" + HttpUtil.ParseParametersToString(parameters);

            // Both stay null if the request throws, which is what the fallback below checks.
            string returnString = null;
            ResultEntity resultEntity = null;

            try
            {
                // The dictionary is passed on as is, so every field, MasterNavVer included,
                // reaches the server.
                if (getOrPost)
                {
                    returnString = HttpUtil.HttpGet(url, parameters);
                }
                else
                {
                    returnString = HttpUtil.HttpPost(url, parameters);
                }
                // With toJson false, the raw reply becomes data and the result is marked OK
                // without its content being examined.
                if (toJson)
                resultEntity = JsonHelper.Deserialize<ResultEntity>(returnString);
                else
                {
                    resultEntity = new ResultEntity(); resultEntity.LetIsOk(true);
                    resultEntity.data = returnString;
                }
            }
            catch (Exception e)
            {
                // The exception is logged with its stack trace, and the method carries on to the
                // fallback below.
                LogService.Log("CallApi的Get请求异常：[" + url + "]" + e.Message, e.StackTrace);
            }

            // Covers both a caught exception and a deserializer that returns null, so the returned
            // result is not null.
            if (resultEntity == null)
            {
                resultEntity = new ResultEntity();
                resultEntity.LetRequestFail();
            }
            // The url is set on both the success and the failure path.
            resultEntity.url = debugUrl;
            return resultEntity;
        }

        #endregion

    }
}
