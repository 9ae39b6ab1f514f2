/*
 * Wraps the platform's HTTP endpoints in static methods that fill a string dictionary of request
 * parameters, including a "method" value from ApiDefine, and pass it to CallApi or CallApiSdbTrun.
 * Those helpers append the application version and send the dictionary by GET, POST or
 * HttpPostData. They then turn the reply into a ResultEntity, either by JSON deserialization or by
 * wrapping the raw text as a successful result. Exceptions during the request are logged and
 * become a failed ResultEntity, whose url records the full query string. CalculationUpload instead
 * posts a file through HttpUpload and handles its own failures.
 */
using System;
using System.Collections.Generic;
using RenreVia.BimEngine.Revit.Core.Model;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Model;

namespace RenreVia.BimEngine.Revit.Core.Api
{
    public class TornetixApi
    {
        public static ResultEntity Login(string loginid, string password, string clientNo,string osystem,string otherinfo,string currentClientVersion)
        {
            Dictionary<string, string> p = new Dictionary<string, string>();
            p.Add("method", ApiDefine.Login.Method);
            p.Add("loginid", loginid);
            p.Add("password", password);
            p.Add("clientNo", clientNo);
            p.Add("osystem", osystem);
            p.Add("otherinfo", otherinfo);
            p.Add("currentClientVersion", currentClientVersion);
            // The int 2 binds to the getOrPost overload, so this is a POST whose reply is
            // deserialized as JSON.
            ResultEntity result = CallApi(ApiDefine.Login.Url, p, 2);
            // CallApi already set result.url with the password in the query; removing the key and
            // rebuilding overwrites that value. The rebuilt string still contains MasterRevitVer,
            // because CallApi added it to this same dictionary.
            p.Remove("password");
            result.url = ApiDefine.Login.Url + "?" + HttpUtil.ParseParametersToString(p);
            return result;
        }
        public static ResultEntity GetUserProjects(int userid)
        {
            Dictionary<string, string> p = new Dictionary<string, string>();
            p.Add("method", ApiDefine.GetUserProjects.Method);
            p.Add("userid", userid + "");
            // With no third argument CallApi sends a GET and deserializes JSON; integers become
            // text by concatenation with an empty string.
            return CallApi(ApiDefine.GetUserProjects.Url, p);
        }
        public static ResultEntity GetUserProjectModelTree(int userid, int projectid, string needCalculation = "")
        {
            Dictionary<string, string> p = new Dictionary<string, string>();
            p.Add("method", ApiDefine.GetUserProjectModelTree.Method);
            p.Add("userid", userid + "");
            p.Add("projectid", projectid + "");
            // Sent even when empty, as a parameter with no value.
            p.Add("needCalculation", needCalculation );
            return CallApi(ApiDefine.GetUserProjectModelTree.Url, p);
        }

        /// <summary>
        /// The integer goes under the plural key "userids", and a null projectid is sent as an
        /// empty value. The URL is the model server rewritten to the 4DAnalog path.
        /// </summary>
        public static ResultEntity ModelAuthority_selectGlobalAuthority(string projectid, int userids, string authority = "create", string type = "1")
        {
            Dictionary<string, string> p = new Dictionary<string, string>();
            p.Add("method", ApiDefine.ModelAuthority_selectGlobalAuthority.Method);
            p.Add("userids", userids + "");
            p.Add("projectid", projectid??"");
            p.Add("authority", authority);
            p.Add("type", type);
            return CallApi(ApiDefine.ModelAuthority_selectGlobalAuthority.Url, p);
        }

        /// <summary>
        /// Null strings are replaced by empty strings and the int counters and modes are sent as
        /// decimal text, so all sixteen arguments are always sent, plus method.
        /// </summary>
        public static ResultEntity CreateLvmUploadTask(string updateLvmid,string modelname, string urlOf3D, string urlOf2D, string project, string treeid, string path, int userid, string username, string uploadtype, string clientNo, int filecounttotal, int filecountsuccess, string sourcefile, int uploadMode=0, int initPerm=0)
        {
            Dictionary<string, string> p = new Dictionary<string, string>();
            p.Add("method", ApiDefine.CreateLvmUploadTask.Method);
            p.Add("updateLvmid", updateLvmid??"");
            p.Add("modelname", modelname??"");
            p.Add("urlOf3D", urlOf3D ?? "");
            p.Add("urlOf2D", urlOf2D ?? "");
            p.Add("project", project ?? "");
            p.Add("treeid", treeid ?? "");
            p.Add("path", path ?? "");
            p.Add("userid", userid + "");
            p.Add("username", username ?? "");
            p.Add("uploadtype", uploadtype ?? "");
            p.Add("clientNo", clientNo ?? "");
            p.Add("filecounttotal", filecounttotal + "");
            p.Add("filecountsuccess", filecountsuccess + "");
            p.Add("sourcefile", sourcefile ?? "");

            p.Add("uploadMode", uploadMode + "");
            p.Add("initPerm", initPerm + "");
            return CallApi(ApiDefine.CreateLvmUploadTask.Url, p);
        }
        public static ResultEntity QueryLvmUploadTask(int userid, string clientNo)
        {
            Dictionary<string, string> p = new Dictionary<string, string>();
            p.Add("method", ApiDefine.QueryLvmUploadTask.Method);
            p.Add("userid", userid + "");
            p.Add("clientNo", clientNo ?? "");
            return CallApi(ApiDefine.QueryLvmUploadTask.Url, p);
        }

        /// <summary>
        /// Sends both file counters for an existing task; for example, 10 and 7 are sent as "10"
        /// and "7".
        /// </summary>
        public static ResultEntity UpdateLvmUploadTask(string taskid, int userid, string clientNo, int filecounttotal, int filecountsuccess)
        {
            Dictionary<string, string> p = new Dictionary<string, string>();
            p.Add("method", ApiDefine.UpdateLvmUploadTask.Method);
            p.Add("taskid", taskid??"");
            p.Add("userid", userid+"");
            p.Add("clientNo", clientNo ?? "");
            p.Add("filecounttotal", filecounttotal + "");
            p.Add("filecountsuccess", filecountsuccess + "");
            return CallApi(ApiDefine.UpdateLvmUploadTask.Url, p);
        }

        public static ResultEntity AddTreeMenu(string name, string projectid, int userid, string userName, string list = "",string cost = "")
        {
            Dictionary<string, string> p = new Dictionary<string, string>();
            p.Add("method", ApiDefine.AddTreeMenu.Method);
            p.Add("userId", userid + "");
            p.Add("userName", userName);
            p.Add("name", name);
            p.Add("projectid", projectid);
            p.Add("list", list);
            p.Add("cost", cost);
            // Passing false selects the toJson overload. The request is a GET, and the raw
            // response text is returned in data with the result marked OK, whatever the server
            // sent.
            return CallApi(ApiDefine.AddTreeMenu.Url, p, false);
        }
        public static ResultEntity EditTree(long id, string name, bool moxing=true)
        {
            Dictionary<string, string> p = new Dictionary<string, string>();
            p.Add("method", ApiDefine.EditTree.Method);
            p.Add("id", id+"");
            p.Add("name", name);
            // The flag is written as lowercase "true" or "false"; bool.ToString() would give
            // "True" or "False".
            p.Add("moxing", moxing ? "true" : "false");
            return CallApi(ApiDefine.EditTree.Url, p, false);
        }

        /// <summary>
        /// Posts lvmid, modelversion and the file bytes as form fields through HttpUpload rather
        /// than CallApi. No MasterRevitVer is added, and result.url is not set here.
        /// </summary>
        public static ResultEntity CalculationUpload(string lvmid, string modelversion, string fileDataName,string fileName, string fullPath)
        {
            ResultEntity x = null;
            try
            {
                HttpUpload p = new HttpUpload();
                p.SetFieldValue("lvmid",lvmid);
                p.SetFieldValue("modelversion", modelversion);
                // The whole file is read into memory before upload; any exception, including one
                // from reading the file, lands in the catch below.
                var b = FileAccessHelper.ReadFileByte(fullPath);
                var t = "application/x-www-form-urlencoded";
                // The file bytes are added under fileDataName together with fileName and the
                // content type string t.
                p.SetFieldValue(fileDataName, fileName, t, b);
                string res = null;
                var url = ApiDefine.CalculationUpload.Url;
                p.Upload(url, out res);
                var r = res;
                x = JsonHelper.Deserialize<ResultEntity>(r);
                // A reply that deserializes to null is reported as a failed request, the same as
                // an exception.
                if (x == null)
                {
                    x = new ResultEntity();
                    x.LetRequestFail();
                }
            }catch(Exception ex)
            {
                // Only the stack trace is logged, not the exception message.
                LogService.Log(ex.StackTrace); 
                x = new ResultEntity();
                x.LetRequestFail();
            }
            return x;
        }

        /// <summary>
        /// 同步第三方工具
        /// </summary>
        public static ResultEntity SdbTrunSynchro(string lvmid, string modelversion)
        {
            Dictionary<string, string> p = new Dictionary<string, string>();
            p.Add("method", ApiDefine.SdbTrunSynchro.Method);
            // The lvmid argument is sent under the key "lmvid"; modelversion is added as given,
            // without null replacement.
            p.Add("lmvid", lvmid ?? "");
            p.Add("modelversion", modelversion );
            // false and 1 select a GET whose raw response text comes back as a successful result,
            // so the caller must inspect data itself.
            return CallApiSdbTrun(ApiDefine.SdbTrunSynchro.Url, p, false, 1);
        }
        public static ResultEntity CalculationClean(int modelId)
        {
            Dictionary<string, string> p = new Dictionary<string, string>();
            p.Add("method", ApiDefine.CalculationClean.Method);
            p.Add("modelId", modelId+"");
            // toJson false means the result reports OK, with the raw text in data, whenever the
            // GET does not throw.
            return CallApi(ApiDefine.CalculationClean.Url, p, false);
        }

        /// <summary>
        /// Shortcut for JSON replies, GET by default; call sites that pass a bool reach the other
        /// overload instead.
        /// </summary>
        public static ResultEntity CallApi(string url, Dictionary<string, string> parameters, int getOrPost = 1)
        {
            return CallApi(url, parameters, true, getOrPost);
        }

        /// <summary>
        /// Adds to the caller's dictionary and never returns null: every path ends with a
        /// ResultEntity whose url holds the full query string.
        /// </summary>
        public static ResultEntity CallApi(string url, Dictionary<string, string> parameters, bool toJson, int getOrPost = 1)
        {
            if (parameters == null)
            {
                parameters = new Dictionary<string, string>();
            }
            // Dictionary.Add throws on a duplicate key, and this Add runs outside the try, so a
            // dictionary that already holds "MasterRevitVer" throws to the caller. This includes
            // one passed to a second call. A null dictionary is replaced by a new one holding only
            // this version.
            parameters.Add("MasterRevitVer", Properties.Settings.Default.AppVersion);
            // Built before the request, so it lists every parameter sent, including Login's
            // password.
            string url0 = url + "?" + HttpUtil.ParseParametersToString(parameters);
            string re = null;
            ResultEntity result = null;
            try
            {
                // getOrPost selects the transport: 1 for GET, 2 for POST, 3 for HttpPostData. Any
                // other value sends no request and leaves re null.
                if (getOrPost == 1)
                {
                    re = HttpUtil.HttpGet(url, parameters);
                }
                else if (getOrPost == 2)
                {
                    re = HttpUtil.HttpPost(url, parameters);
                }
                else if (getOrPost == 3)
                {
                    re = HttpUtil.HttpPostData(url, parameters);
                }
                // A null from deserialization is turned into a failed result by the check below.
                if (toJson) result = JsonHelper.Deserialize<ResultEntity>(re);
                else
                {
                    result = new ResultEntity();
                    // Raw mode marks the result OK as soon as the call returns, without looking at
                    // the text.
                    result.LetIsOk(true);
                    result.data = re;
                }
            }
            catch (Exception e)
            {
                // The exception is logged and swallowed; result is still null at this point, so
                // the block below reports a failure.
                LogService.Log("CallApi的Get请求异常：[" + url + "]" + e.Message, e.StackTrace);
            }
            if (result == null)
            {
                result = new ResultEntity();
                result.LetRequestFail();
            }
            // Overwrites any url value that came from the JSON reply.
            result.url = url0;
            return result;
        }

        public static ResultEntity CallApiSdbTrun(string url, Dictionary<string, string> parameters, int getOrPost = 2)
        {
            // Same as the CallApi shortcut but defaults to POST.
            return CallApiSdbTrun(url, parameters, true, getOrPost);
        }

        /// <summary>
        /// Matches CallApi step for step, including the duplicate-key rule for MasterRevitVer. Only
        /// two things differ: getOrPost defaults to 2, and the log message below shows the full
        /// query string url0 rather than the bare url.
        /// </summary>
        public static ResultEntity CallApiSdbTrun(string url, Dictionary<string, string> parameters, bool toJson, int getOrPost = 2)
        {
            if (parameters == null)
            {
                parameters = new Dictionary<string, string>();
            }
            parameters.Add("MasterRevitVer", Properties.Settings.Default.AppVersion);
            string url0 = url + "?" + HttpUtil.ParseParametersToString(parameters);
            string re = null;
            ResultEntity result = null;
            try
            {
                if (getOrPost == 1)
                {
                    re = HttpUtil.HttpGet(url, parameters);
                }
                else if (getOrPost == 2)
                {
                    re = HttpUtil.HttpPost(url, parameters);
                }
                else if (getOrPost == 3)
                {
                    re = HttpUtil.HttpPostData(url, parameters);
                }
                if (toJson) result = JsonHelper.Deserialize<ResultEntity>(re);
                else
                {
                    result = new ResultEntity();
                    result.LetIsOk(true);
                    result.data = re;
                }
            }
            catch (Exception e)
            {
                LogService.Log("CallApi的Get请求异常：[" + url0 + "]" + e.Message, e.StackTrace);
            }
            if (result == null)
            {
                result = new ResultEntity();
                result.LetRequestFail();
            }
            result.url = url0;
            return result;
        }
    }
}
