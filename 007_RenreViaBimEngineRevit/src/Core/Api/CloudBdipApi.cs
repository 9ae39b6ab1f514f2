/*
 * Wraps the cloud platform's HTTP endpoints as static methods that each pack their arguments into
 * a string dictionary and pass it, with an endpoint URL from ApiDefine, to CallApi. CallApi adds
 * the client version, sends the request as GET or POST through HttpUtil, and turns the reply into
 * a ResultEntity, either by deserializing JSON or by storing the raw text in data. Exceptions
 * raised while sending or parsing are logged and come back as a failed ResultEntity rather than
 * propagating. The result's url records the endpoint with its query string. Most wrappers use GET;
 * CreateNewTreeNode and CheckModelTrans pass false to select POST.
 */
using RenreVia.BimEngine.Revit.Core.Model;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Model;
using System;
using System.Collections.Generic;

namespace RenreVia.BimEngine.Revit.Core.Api
{
    /// <summary>
    /// 云平台API接口帮助类
    /// </summary>
    public class CloudBdipApi
    {
        #region 接口请求
        /// <summary>
        /// 请求上传许可证
        /// </summary>
        /// <returns></returns>
        public static ResultEntity RequestLicense(string bdipCode, string userId, string userName, string clientNo, string hardId, string companyName, string requesterName, string requesterPhone, string requesterEmail)
        {
            // Values are forwarded exactly as given, with no null-to-empty replacement as in the
            // later wrappers. CallApi appends MasterRevitVer to this dictionary before sending.
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("bdipCode", bdipCode);
            parameters.Add("userId", userId);
            parameters.Add("userName", userName);
            parameters.Add("clientNo", clientNo);
            parameters.Add("hardId", hardId);
            parameters.Add("companyName", companyName);
            parameters.Add("requesterName", requesterName);
            parameters.Add("requesterPhone", requesterPhone);
            parameters.Add("requesterEmail", requesterEmail);
            return CallApi(ApiDefine.CloudBdipRequestLicense.Url, parameters);
        }
        /// <summary>
        /// 用户登录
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
            // The wire names differ from the argument names: loginid is sent as identifier and
            // password as credential.
            parameters.Add("identifier", loginid);
            parameters.Add("credential", password);
            parameters.Add("clientNo", clientNo);
            parameters.Add("osystem", osystem);
            parameters.Add("otherinfo", otherinfo);
            parameters.Add("currentClientVersion", currentClientVersion);
            // isDto is a constant "1" sent on every login and does not depend on any argument.
            parameters.Add("isDto", "1");
            ResultEntity loginResult = CallApi(ApiDefine.CloudBdipLogin.Url, parameters);
            // CallApi set url to the endpoint plus the full query string, which includes the
            // credential. This line replaces it with the bare endpoint, so the returned result
            // does not carry the password. loginResult is non-null here because CallApi
            // substitutes a failed entity for a null one.
            loginResult.url = ApiDefine.CloudBdipLogin.Url;
            return loginResult;
        }
        /// <summary>
        /// 获取模型转换列表跳转url
        /// </summary>
        /// <returns></returns>
        public static ResultEntity GotoModelPageUrl(string loginid, string password, string userId, string treeId)
        {
            // Only identifier, credential and treeId are put in the request. The reply is
            // deserialized as JSON, as in the other default GET calls.
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("identifier", loginid);
            parameters.Add("credential", password);
            parameters.Add("treeId", treeId);
            return CallApi(ApiDefine.CloudBdipGotoModelPage.Url, parameters);
        }
        #endregion

        #region 其他接口请求
        /// <summary>
        /// 创建模型上传任务
        /// </summary>
        /// <returns></returns>
        public static ResultEntity CreatebimModelUploadTask(string lvmid, string modelname, string urlOf3D, string urlOf2D, string project, string parentId, string path, int userid, string username, string uploadtype, string clientNo, int filecounttotal, string sourcefile, int uploadMode)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            // Besides the endpoint URL, these wrappers also send the ApiDefine entry's Method
            // value as the "method" parameter.
            parameters.Add("method", ApiDefine.CloudBdipCreatebimModelUploadTask.Method);
            // modelname is sent twice, as nodeName and as modelName. Null strings become "" so
            // that every key is always present.
            parameters.Add("nodeName", modelname ?? "");// 模型名称
            parameters.Add("parentId", parentId ?? "");// 父节点
            parameters.Add("modelName", modelname ?? "");// 模型名称
            parameters.Add("file3dUrl", urlOf3D ?? "");// lvm链接
            parameters.Add("file2dUrl", urlOf2D ?? "");// bdip文件链接
            parameters.Add("project", project ?? "");
            parameters.Add("path", path ?? "");
            // Integers are turned into strings by concatenation, so userid 42 becomes "42". They
            // can never be null.
            parameters.Add("userId", userid + "");
            parameters.Add("userName", username ?? "");
            parameters.Add("uploadtype", uploadtype ?? "");
            parameters.Add("clientNo", clientNo ?? "");
            parameters.Add("filecounttotal", filecounttotal + "");// 总文件数量
            parameters.Add("sourcefile", sourcefile ?? "");
            parameters.Add("uploadMode", uploadMode + "");
            return CallApi(ApiDefine.CloudBdipCreatebimModelUploadTask.Url, parameters);
        }
        /// <summary>
        /// 树形结构显示带有权限的树形结构-展示
        /// </summary>
        /// <param name="userid"></param>
        /// <returns></returns>
        public static ResultEntity GetOfflineAllChildTreeNodeByUserId(int userid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGetOfflineAllChildTreeNodeByUserId.Method);
            parameters.Add("userId", userid + "");
            // enable is fixed at "1". This call differs from GetAllChildTreeNodeByUserId only in
            // the ApiDefine entry it uses and in taking an int rather than a long.
            parameters.Add("enable", "1");
            return CallApi(ApiDefine.CloudBdipGetOfflineAllChildTreeNodeByUserId.Url, parameters);
        }

        /// <summary>
        /// 树形结构建立新节点名称
        /// </summary>
        /// <param name="nodeName"></param>
        /// <returns></returns>
        public static ResultEntity CreateNewTreeNode(string nodeName, int userid, string userName, long parentId = 0, int nodeType = 0)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipCreateNewTreeNode.Method);
            parameters.Add("userId", userid + "");
            // userName and nodeName are not null-coalesced here. With the defaults, parentId and
            // nodeType are sent as "0".
            parameters.Add("userName", userName);
            parameters.Add("nodeName", nodeName);
            parameters.Add("parentId", parentId + "");
            parameters.Add("nodeType", nodeType + "");
            // This three-argument call binds to the first CallApi overload, because an exact match
            // with no defaults filled in wins over one that needs getOrPost filled in. So false
            // means POST, and toJson stays true.
            return CallApi(ApiDefine.CloudBdipCreateNewTreeNode.Url, parameters,false);
        }

        /// <summary>
        /// 树形结构修改节点名称
        /// </summary>
        /// <param name="nodeName"></param>
        /// <returns></returns>
        public static ResultEntity UpdateModelTree(long id, string nodeName)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipCreateNewTreeNode.Method);
            // The long id is sent as its decimal string, so 1005 becomes "1005".
            parameters.Add("id", id + "");
            parameters.Add("nodeName", nodeName);
            return CallApi(ApiDefine.CloudBdipUpdateModelTree.Url, parameters);
        }

        /// <summary>
        /// 树形结构加载用户可访问的内容-详细
        /// </summary>
        /// <param name="userid"></param>
        /// <returns></returns>
        public static ResultEntity GetAllChildTreeNodeByUserId(long userid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGetAllChildTreeNodeByUserId.Method);
            parameters.Add("userId", userid + "");
            parameters.Add("enable", "1");
            return CallApi(ApiDefine.CloudBdipGetAllChildTreeNodeByUserId.Url, parameters);
        }
        /// <summary>
        /// 用户权限有效期查询接口
        /// </summary>
        /// <param name="userid"></param>
        /// <returns></returns>
        public static ResultEntity GetAuthorizedTimeById(long userid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGetAuthorizedTimeById.Method);
            // This endpoint uses lowercase userid, while the tree-node calls use userId. Key
            // spellings are per endpoint and should be copied, not unified.
            parameters.Add("userid", userid + "");
            return CallApi(ApiDefine.CloudBdipGetAuthorizedTimeById.Url, parameters);
        }
        /// <summary>
        /// 解绑接口
        /// </summary>
        /// <returns></returns>
        public static ResultEntity UpdateHardIdById(long userid, string hardId, int bindNumber, string telephone)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipUpdateHardIdById.Method);
            parameters.Add("userid", userid + "");
            // A null hardId or telephone is sent as an empty string. bindNumber goes as its
            // decimal text.
            parameters.Add("hardid", hardId ?? "");
            parameters.Add("bindNumber", bindNumber + "");
            parameters.Add("telephone", telephone ?? "");
            return CallApi(ApiDefine.CloudBdipUpdateHardIdById.Url, parameters);
        }
        /// <summary>
        /// 发送验证码短信接口(发送验证码)
        /// </summary>
        /// <returns></returns>
        public static ResultEntity SendingSMStoPhone(string telephone, string type)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipSendingSMStoPhone.Method);
            parameters.Add("telephone", telephone ?? "");
            parameters.Add("type", type ?? "");
            return CallApi(ApiDefine.CloudBdipSendingSMStoPhone.Url, parameters);
        }
        /// <summary>
        /// 输入验证码测试接口
        /// </summary>
        /// <returns></returns>
        public static ResultEntity GetVerifierCode(string verifierCode, string phone, string NettDateTime)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGetVerifierCode.Method);
            parameters.Add("verifierCode", verifierCode ?? "");
            parameters.Add("telephone", phone ?? "");
            // The phone argument is sent under the key telephone. NettDateTime is forwarded
            // unchanged as text under nettDateTime.
            parameters.Add("nettDateTime", NettDateTime ?? "");
            return CallApi(ApiDefine.CloudBdipGetVerifierCode.Url, parameters);
        }

        /// <summary>
        /// 获取已经创建的bim模型上传任务列表
        /// </summary>
        /// <param name="userid"></param>
        /// <param name="clientNo"></param>
        /// <returns></returns>
        public static ResultEntity QueryLvmUploadTask(long userid, string clientNo)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipQuerybimModelUploadTask.Method);
            parameters.Add("userid", userid + "");
            parameters.Add("clientNo", clientNo ?? "");
            return CallApi(ApiDefine.CloudBdipQuerybimModelUploadTask.Url, parameters);
        }


        /// <summary>
        /// 根据模型Id和版本号下载模型
        /// </summary>
        /// <param name="modelTreeId"></param>
        /// <param name="modelVersion"></param>
        /// <returns></returns>
        public static ResultEntity GetLvmFilePath(string modelTreeId, string modelVersion)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGetLvmFilePath.Method);
            // Neither value is null-coalesced. The key is lowercase treeid, unlike the treeId used
            // by GotoModelPageUrl.
            parameters.Add("treeid", modelTreeId);
            parameters.Add("modelVersion", modelVersion);
            return CallApi(ApiDefine.CloudBdipGetLvmFilePath.Url, parameters);
        }

        /// <summary>
        /// 根据Token检查用户名密码
        /// </summary>
        /// <param name="clientToken"></param>
        /// <returns></returns>
        public static ResultEntity GaltaRia_GetClientToken(string clientToken)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CloudBdipGaltaRia_GetClientToken.Method);
            // The token is passed as is. Success or failure is whatever the deserialized
            // ResultEntity reports.
            parameters.Add("clientToken", clientToken);
            return CallApi(ApiDefine.CloudBdipGaltaRia_GetClientToken.Url, parameters);
        }

        /// <summary>
        /// 查看是否有模型转换中的任务，如果有返回转换中任务列表
        /// </summary>
        /// <param name="userid"></param>
        /// <returns></returns>
        public static ResultEntity CheckModelTrans(long userid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            // The id is converted to text once, so u and t are derived from the same string.
            // Formatting one differently would make the pair disagree.
            var userIdStr = userid.ToString();
            parameters.Add("u", userIdStr);
            parameters.Add("t", StringUtil.EncryptUserIdWithMD5(userIdStr));    // 用户Id的MD5加密串
            // This also resolves to the first overload, so it sends a POST and still deserializes
            // the reply as JSON.
            return CallApi(ApiDefine.CloudBdipCheckModelTrans.Url, parameters, false);
        }
        #endregion
        #region 基础方法
        /// <summary>
        /// 请求Api公共方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        public static ResultEntity CallApi(string url, Dictionary<string, string> parameters, bool getOrPost = true)
        {
            // This overload fixes toJson to true and forwards the method choice. With the default,
            // the call is a JSON-parsed GET.
            return CallApi(url, parameters, true, getOrPost);
        }
        /// <summary>
        /// 请求Api公共方法
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        public static ResultEntity CallApi(string url, Dictionary<string, string> parameters, bool toJson, bool getOrPost = true)
        {
            // A null dictionary is replaced so that the version key can still be added below.
            if (parameters == null)
            {
                parameters = new Dictionary<string, string>();
            }
            // This adds to the caller's own dictionary. Dictionary.Add throws if MasterRevitVer is
            // already present, for example when one dictionary is reused for a second call.
            // Because this line sits outside the try, that exception reaches the caller.
            parameters.Add("MasterRevitVer", Properties.Settings.Default.AppVersion);
            // The query string is built after the version key is added, so the recorded url
            // includes it. It is used only for result.url; the request itself receives url and
            // parameters separately.
            string urlparam = url + "?" + HttpUtil.ParseParametersToString(parameters);
            string resultJson = null;
            ResultEntity resultEntity = null;
            try
            {
                // true selects HttpGet and false selects HttpPost. Both get the same dictionary.
                if (getOrPost)
                {
                    resultJson = HttpUtil.HttpGet(url, parameters);
                }
                else
                {
                    resultJson = HttpUtil.HttpPost(url, parameters);
                }
                // With toJson false, the raw response body goes into data and LetIsOk(true) marks
                // success without inspecting the content.
                if (toJson)
                    resultEntity = JsonHelper.Deserialize<ResultEntity>(resultJson);
                else
                {
                    resultEntity = new ResultEntity();
                    resultEntity.LetIsOk(true);
                    resultEntity.data = resultJson;
                }
            }
            catch (Exception e)
            {
                // The log names the bare url and the stack trace. resultEntity stays null, which
                // the check below turns into a failure result.
                LogService.Log("CallApi的Get请求异常：[" + url + "]" + e.Message, e.StackTrace);
            }

            // This covers both a caught exception and Deserialize yielding null. Either way the
            // caller receives a non-null entity marked by LetRequestFail.
            if (resultEntity == null)
            {
                resultEntity = new ResultEntity();
                resultEntity.LetRequestFail();
            }
            // url is overwritten on every path that reaches this point, replacing any url field
            // that came from the server's JSON.
            resultEntity.url = urlparam;
            return resultEntity;
        }
        #endregion
    }
}
