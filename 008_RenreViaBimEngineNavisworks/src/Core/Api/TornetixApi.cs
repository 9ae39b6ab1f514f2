/*
 * Wraps server endpoints as static methods that build a field dictionary and pass it to CallApi
 * with an ApiDefine endpoint. CallApi appends the client version, picks GET, HttpPost or
 * HttpPostData from an integer mode, and returns a ResultEntity built from JSON or from the raw
 * reply. Before the request it copies the fields for a debug URL with any password value masked.
 * It catches and logs request errors and returns a request-failed result instead. Unlike
 * CloudBdipApi, the method is chosen by an int, so a bool third argument means toJson rather than
 * the method.
 */
using System;
using System.Collections.Generic;
using RenreVia.BimEngine.Navisworks.Core.Model;
using RenreVia.BimEngine.Navisworks.Utility;
using RenreVia.BimEngine.Navisworks.Properties;

namespace RenreVia.BimEngine.Navisworks.Core.Api
{
    public class BdipApi
    {/// <summary>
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

            parameters.Add("method", ApiDefine.Login.Method);
            parameters.Add("loginid", loginid);
            parameters.Add("password", password);
            parameters.Add("clientNo", clientNo);
            parameters.Add("osystem", osystem);
            parameters.Add("otherinfo", otherinfo);
            parameters.Add("currentClientVersion", currentClientVersion);

            // Mode 2 sends the login through HttpPost; the password still goes in the request but
            // is masked in the result's debug url.
            return CallApi(ApiDefine.Login.Url, parameters, 2);
        }

        /// <summary>
        /// 获取用户项目列表
        /// </summary>
        /// <returns></returns>
        public static ResultEntity GetUserProjects(int userid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.GetUserProjects.Method);
            parameters.Add("userid", userid.ToString());
            // Uses the default mode 1, a GET, with JSON parsing.
            return CallApi(ApiDefine.GetUserProjects.Url, parameters);
        }
        /// <summary>
        /// 获取用户模型树
        /// </summary>
        /// <param name="userid"></param>
        /// <returns></returns>
        public static ResultEntity GetUserProjectModelTree(int userid, int projectid)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.GetUserProjectModelTree.Method);
            parameters.Add("userid", userid.ToString());
            parameters.Add("projectid", projectid.ToString());
            return CallApi(ApiDefine.GetUserProjectModelTree.Url, parameters);
        }

        /// <summary>
        /// A call with only userid and projectid binds to the two-parameter overload above, since
        /// C# prefers the candidate that needs no default filled in. This one runs only when
        /// needCalculation is passed, and then it sends the field even when empty.
        /// </summary>
        public static ResultEntity GetUserProjectModelTree(int userid, int projectid,string needCalculation= "")
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.GetUserProjectModelTree.Method);
            parameters.Add("userid", userid.ToString());
            parameters.Add("projectid", projectid.ToString());
            parameters.Add("needCalculation", needCalculation);
            return CallApi(ApiDefine.GetUserProjectModelTree.Url, parameters);
        }

        /// <summary>
        /// 获取模型权限
        /// </summary>
        /// <returns></returns>
        public static ResultEntity ModelAuthority_selectGlobalAuthority(string projectid, int userids, string authority = "create", string type = "1")
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();

            parameters.Add("method", ApiDefine.ModelAuthority_selectGlobalAuthority.Method);
            // The single int user id is sent under the plural field name userids.
            parameters.Add("userids", userids.ToString());
            // A null projectid becomes an empty string; authority and type default to create and
            // 1.
            parameters.Add("projectid", projectid ?? "");
            parameters.Add("authority", authority);
            parameters.Add("type", type);
            return CallApi(ApiDefine.ModelAuthority_selectGlobalAuthority.Url, parameters);
        }
        /// <summary>
        /// 创建模型上传任务
        /// </summary>
        /// <param name="modelname"></param>
        /// <param name="urlOf3D"></param>
        /// <param name="urlOf2D"></param>
        /// <param name="project"></param>
        /// <param name="treeid"></param>
        /// <param name="path"></param>
        /// <param name="userid"></param>
        /// <param name="username"></param>
        /// <param name="uploadtype"></param>
        /// <param name="clientNo"></param>
        /// <param name="filecounttotal"></param>
        /// <param name="sourcefile"></param>
        /// <param name="initPerm">是否需要初始化权限0不需要1需要</param>
        /// <returns></returns>
        public static ResultEntity CreateLvmUploadTask(string updateLvmid, string modelname, string urlOf3D, string urlOf2D, string project, string treeid, string path, int userid, string username, string uploadtype, string clientNo, int filecounttotal, int filecountsuccess, string sourcefile, int uploadMode, int initPerm = 0)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.CreateLvmUploadTask.Method);
            // Every string field falls back to an empty string when null; ints go as decimal text,
            // e.g. filecountsuccess 3 becomes "3".
            parameters.Add("updateLvmid", updateLvmid ?? "");
            parameters.Add("modelname", modelname ?? "");
            parameters.Add("urlOf3D", urlOf3D ?? "");
            parameters.Add("urlOf2D", urlOf2D ?? "");
            parameters.Add("project", project ?? "");
            parameters.Add("treeid", treeid ?? "");
            parameters.Add("path", path ?? "");
            parameters.Add("userid", userid.ToString());
            parameters.Add("username", username ?? "");
            parameters.Add("uploadtype", uploadtype ?? "");
            parameters.Add("clientNo", clientNo ?? "");
            parameters.Add("filecounttotal", filecounttotal.ToString());
            parameters.Add("filecountsuccess", filecountsuccess.ToString());
            parameters.Add("sourcefile", sourcefile ?? "");
            parameters.Add("uploadMode", uploadMode.ToString());
            // initPerm defaults to 0 and is always sent.
            parameters.Add("initPerm", initPerm.ToString());
            return CallApi(ApiDefine.CreateLvmUploadTask.Url, parameters);
        }

        /// <summary>
        /// 查询模型上传任务
        /// </summary>
        /// <param name="userid"></param>
        /// <returns></returns>
        public static ResultEntity QueryLvmUploadTask(int userid, string clientNo)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.QueryLvmUploadTask.Method);
            parameters.Add("userid", userid.ToString());
            parameters.Add("clientNo", clientNo ?? "");
            return CallApi(ApiDefine.QueryLvmUploadTask.Url, parameters);
        }

        /// <summary>
        /// 修改模型文件上传数进度
        /// </summary>
        /// <param name="userid"></param>
        /// <param name="filecounttotal"></param>
        /// <param name="filecountsuccess"></param>
        /// <returns></returns>
        public static ResultEntity UpdateLvmUploadTask(string taskid, int userid, string clientNo, int filecounttotal, int filecountsuccess)
        {
            // Reports upload progress as two counts, e.g. 5 of 12 files done sends filecounttotal
            // 12 and filecountsuccess 5.
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.UpdateLvmUploadTask.Method);
            parameters.Add("taskid", taskid ?? "");
            parameters.Add("userid", userid.ToString());
            parameters.Add("clientNo", clientNo ?? "");
            parameters.Add("filecounttotal", filecounttotal.ToString());
            parameters.Add("filecountsuccess", filecountsuccess.ToString());
            return CallApi(ApiDefine.UpdateLvmUploadTask.Url, parameters);
        }

        /// <summary>
        /// 添加模型树节点
        /// </summary>
        /// <param name="name"></param>
        /// <param name="projectid"></param>
        /// <param name="list"></param>
        /// <param name="cost"></param>
        /// <returns></returns>
        public static ResultEntity AddTreeMenu(string name, string projectid, int userid, string userName, string list = "", string cost = "")
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            parameters.Add("method", ApiDefine.AddTreeMenu.Method);
            parameters.Add("userId", userid.ToString());
            parameters.Add("userName", userName);
            parameters.Add("name", name);
            // name, projectid, userName, list and cost are added without null checks; list and
            // cost default to empty.
            parameters.Add("projectid", projectid);
            parameters.Add("list", list);
            parameters.Add("cost", cost);
            // false binds to the toJson parameter because a bool does not convert to the int mode.
            // This is therefore a GET whose raw reply is returned as data and marked OK.
            return CallApi(ApiDefine.AddTreeMenu.Url, parameters, false);
        }

        /// <summary>
        /// 模型树节点编辑
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public static ResultEntity EditTree(long id, string name, bool moxing = true)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();

            //模型权限用的接口
            parameters.Add("method", ApiDefine.EditTree.Method);

            parameters.Add("id", id.ToString());
            parameters.Add("name", name);
            //true  修改模型的leiming
            //false 修改模型的 wenjianleiming
            parameters.Add("moxing", moxing ? "true" : "false");

            // Same as AddTreeMenu: a GET with the raw reply as data.
            return CallApi(ApiDefine.EditTree.Url, parameters, false);
        }


        public static ResultEntity CallApi(string url, Dictionary<string, string> parameters, int getOrPost = 1)
        {
            // Always parses as JSON; mode 1 is GET, 2 is HttpPost and 3 is HttpPostData.
            return CallApi(url, parameters, true, getOrPost);
        }

        /// <summary>
        /// post 调用
        /// </summary>
        /// <param name="url"></param>
        /// <param name="parameters"></param>
        /// <returns></returns>
        public static ResultEntity CallApi(string url, Dictionary<string, string> parameters, bool toJson, int getOrPost = 1)
        {
            if (parameters == null)
            {
                parameters = new Dictionary<string, string>();
            }

            // Add throws before the try if MasterNavVer is already present, and it changes the
            // caller's dictionary.
            parameters.Add("MasterNavVer", Settings.Default.AppVersion);

            // The copy lets the real password go in the request while only the debug URL shows
            // ***. Only the key named exactly password is masked.
            var debugParameters = new Dictionary<string, string>(parameters);
            if (debugParameters.ContainsKey("password"))
            {
                debugParameters["password"] = "***";
            }
            var debugUrl = url + "?" + HttpUtil.ParseParametersToString(debugParameters);

            string returnString = null;
            ResultEntity resultEntity = null;

            try
            {
                // Any mode other than 1, 2 or 3 sends nothing and leaves returnString null; with
                // toJson false that still yields an OK result with null data.
                if (getOrPost == 1)
                {
                    returnString = HttpUtil.HttpGet(url, parameters);
                }
                else if (getOrPost == 2)
                {
                    returnString = HttpUtil.HttpPost(url, parameters);
                }
                else if (getOrPost == 3)
                {
                    returnString = HttpUtil.HttpPostData(url, parameters);
                }
                
                
                if (toJson)
                resultEntity = JsonHelper.Deserialize<ResultEntity>(returnString);
                else
                {
                    // The raw reply is not examined, so any text the server returns is marked OK.
                    resultEntity = new ResultEntity(); resultEntity.LetIsOk(true);
                    resultEntity.data = returnString;
                }
                    

            }
            catch (Exception e)
            {
                // Errors from the request or from parsing are logged and swallowed; resultEntity
                // stays null, and the fallback below fills it.
                LogService.Log("CallApi的Get请求异常：[" + url + "]" + e.Message, e.StackTrace);
            }

            // Also covers a JSON reply that deserializes to null, so the return is never null.
            if (resultEntity == null)
            {
                resultEntity = new ResultEntity();
                resultEntity.LetRequestFail();
            }
            // Holds the masked debug URL on success and failure alike.
            resultEntity.url = debugUrl;
            return resultEntity;
        }




    }
}
