/*
 * Runs a local HTTP bridge that answers requests from web pages on this machine, plus a one-shot
 * handler for launch parameters. Start and Restart set Running and call LocalHttpTask, which opens
 * an HttpListener on AppData.LocalHttpServerUrlPrex and starts a worker thread. That thread blocks
 * on each request, reads its query parameters and dispatches on the command value: login popups,
 * model extraction checks, a port lookup, or a default file count. It then writes a JSON
 * RespEntity with CORS headers. AutomaticLoginRunning instead parses a URL string by position and
 * runs the same login dispatch once. Both paths share Running, localThread and AppData.commandStr,
 * and Stop clears Running and localThread so a later Start can create a new worker.
 */
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.Conf;
using ZenlaVia.Core.Model.Extract;
using ZenlaVia.Core.Utils;
using System;
using System.IO;
using System.Net;
using System.Threading;
using System.Web;

namespace ZenlaVia.Core.Service
{
    /// <summary>
    /// 透传服务器,接收JS上传控件向本地发送的HTTP请求
    /// </summary>
    public class LocalHttpServerService : BaseService
    {
        /// <summary>
        /// Lazily created singleton behind Instance; the setter lets callers replace it, and the
        /// command handlers below always call through Instance rather than this.
        /// </summary>
        private static LocalHttpServerService instance;
        /// <summary>
        /// One worker thread shared by LocalHttpTask and AutomaticLogin; each only creates a thread
        /// while this is null, so the first one started keeps it until Stop sets it back to null.
        /// </summary>
        private Thread localThread;
        public static LocalHttpServerService Instance
        {
            get
            {
                if (instance == null)
                    instance = new LocalHttpServerService();
                return instance;
            }
            set
            {
                instance = value;
            }
        }

        /// <summary>
        /// Reused by LocalHttpTask when already present; Stop closes it and sets it to null, so the
        /// next Start builds a fresh listener.
        /// </summary>
        private HttpListener HttpListenerCurrent { get; set; }
        /// <summary>
        /// Loop condition for both worker threads; Start and AutomaticLoginRunning do nothing while
        /// it is true, and AutomaticLogin's worker clears it after its single pass.
        /// </summary>
        public bool Running { get; set; }
        public void Start()
        {
            if (!Running)
            {
                Running = true;
                LocalHttpTask();
            }
        }

        public void AutomaticLoginRunning(string contentUrl)
        {
            if (!Running)
            {
                Running = true;
                AutomaticLogin(contentUrl);
            }
        }
        /// <summary>
        /// Running is cleared first so the worker exits on its next loop check; the listener is
        /// closed and aborted, and any exception from Thread.Abort is ignored while the finally
        /// block still sets localThread to null.
        /// </summary>
        public void Stop(bool doCallback = true)
        {
            Running = false;
            if (HttpListenerCurrent != null)
            {
                HttpListenerCurrent.Close();
                HttpListenerCurrent.Abort();
                HttpListenerCurrent = null;
            }
            if (localThread != null)
            {
                if (localThread != null)
                {
                    try
                    {
                        localThread.Abort();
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
        }
        /// <summary>
        /// Stop(false) resets Running, the listener and localThread, so Start then goes through
        /// LocalHttpTask with a new listener and a new worker thread.
        /// </summary>
        public void Restart()
        {
            Stop(false);
            Start();
        }

        /// <summary>
        /// Both paths are normalized with Path.GetFullPath, stripped of trailing separators and
        /// given exactly one, then compared as a case-insensitive prefix. For a root of C:\models,
        /// C:\models\p\x.svf becomes C:\models\p\x.svf\ and passes, while C:\models2\x becomes
        /// C:\models2\x\ and fails, because the appended separator stops sibling names from
        /// matching. The root itself also passes. An empty base directory means the current
        /// directory, and any exception (null or invalid path) gives false.
        /// </summary>
        private static bool IsUnderModelFolder(string fullPath)
        {
            try
            {
                string baseDir = AppData.LocalModelFullPath;
                char[] separators = { Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar };
                string root = Path.GetFullPath(string.IsNullOrEmpty(baseDir) ? "." : baseDir).TrimEnd(separators) + Path.DirectorySeparatorChar;
                string target = Path.GetFullPath(fullPath).TrimEnd(separators) + Path.DirectorySeparatorChar;
                return target.StartsWith(root, StringComparison.OrdinalIgnoreCase);
            }
            catch (Exception)
            {
                return false;
            }
        }
        //命令: popup
        //即透传所有参数，无须判断，与下面接口参数完全相同
        //切换我所: changeService
        //透传所有参数，无须判断，与下面接口参数完全相同，把弹出窗口弹起，登录，进入模型页面
        public void AutomaticLogin(string str)
        {
            // Takes everything after the first '?', or the whole string when there is none because
            // IndexOf returns -1 and the start index becomes 0. A trailing '/' is then trimmed.
            int startIndex = str.IndexOf("?") + 1;
            str = str.Substring(startIndex).TrimEnd('/');
            // Values are read by position, not by name. For example,
            // command=popup&username=u&password=p&bdipCode=3&fromCode=3 splits into ten parts, so
            // indexes 1, 3, 5, 7 and 9 hold popup, u, p, 3 and 3. Parameters in another order are
            // misread, and fewer than ten parts throws IndexOutOfRangeException.
            string[] paraArray = str.Split(new[] { '&', '=' });
            string toJson = string.Empty;
            //命令
            string command = paraArray[1];
            //登录政务账号
            string loginUsername = paraArray[3];
            //政务密码
            string loginUserPassword = paraArray[5];
            //当前平台
            string platform = paraArray[7];
            //来自平台
            string fromCode = paraArray[9];
            string bdipCode = platform;
            // Recorded before the thread starts, so AppData.commandStr already holds the command
            // when this method returns.
            AppData.commandStr = command;
            if (localThread == null)
            {
                // The loop body runs once, because it sets Running to false at its end; the parsed
                // values are captured by the lambda.
                localThread = new Thread(() =>
                {
                    while (Running)
                    {
                        if (!string.IsNullOrEmpty(command))
                        {
                            int code = 404;
                            // popup only triggers the auto-login, and only when both the username
                            // and the password are non-empty; it does not raise command_popup
                            // first.
                            if ("popup" == command)
                            {
                                code = 200;
                                if (!string.IsNullOrEmpty(loginUsername) && !string.IsNullOrEmpty(loginUserPassword))
                                {
                                    //自动登录
                                    Instance.OnClickMouseInvokeForLogin("command_popup_login", null, null, null,
                                        loginUsername, loginUserPassword, command, bdipCode);
                                }
                            }
                            // changeService always raises command_popup first, then auto-logs in
                            // under the same condition as popup.
                            if ("changeService" == command)
                            {
                                Instance.OnClickMouseInvoke("command_popup", null, null, null);
                                code = 200;
                                if (!string.IsNullOrEmpty(loginUsername) && !string.IsNullOrEmpty(loginUserPassword))
                                {
                                    //自动登录
                                    Instance.OnClickMouseInvokeForLogin("command_popup_login", null, null, null,
                                        loginUsername, loginUserPassword, command, bdipCode);
                                }
                            }
                            // code stays 404 for any command other than popup or changeService.
                            var respMsg = new RespEntity<int, string, string>(code, "ok", bdipCode);
                            toJson = JsonHelper.ConvertToJson(respMsg);
                        }
                        else
                        {
                            var respMsg = new RespEntity<string>(bdipCode);
                            toJson = JsonHelper.ConvertToJson(respMsg);
                        }
                        // 启动参数只处理一次，之后本地桥（LocalHttpServerTask）可以启动
                        Running = false;
                    }
                });
                localThread.Start();
            }
        }

        public void LocalHttpTask()
        {
            // An existing listener is kept, so a prefix already added by an earlier call stays
            // registered.
            HttpListenerCurrent = HttpListenerCurrent == null ? new HttpListener() : HttpListenerCurrent;
            HttpListenerCurrent.AuthenticationSchemes = AuthenticationSchemes.Anonymous;
            string starLite = AppData.LocalHttpServerUrlPrex;
            HttpListenerCurrent.Prefixes.Add(starLite);
            // Start throws before any worker thread exists if the prefix cannot be bound, for
            // example when another process already holds it.
            HttpListenerCurrent.Start();
            Console.WriteLine(@"WebServer Start Successed.......");
          
            // Only creates a worker if none exists; if AutomaticLogin's thread still occupies
            // localThread, no request loop is started here.
            if (localThread == null)
            {
                localThread = new Thread(() =>
                {
                    while (Running)
                    {

                        if (HttpListenerCurrent != null && HttpListenerCurrent.IsListening)
                        {
                            HttpListenerContext httpListenerContext = null;
                            try
                            {
                                // GetContext blocks until a request arrives. The HTTP status is
                                // set to 200 up front, and outcomes are reported through the code
                                // field of the JSON body instead.
                                httpListenerContext = HttpListenerCurrent.GetContext();
                                httpListenerContext.Response.StatusCode = (int)HttpStatusCode.OK;
                                string requestData = string.Empty;
                                //命令(popup)
                                string command = httpListenerContext.Request.QueryString["command"];
                                string modelUrl = httpListenerContext.Request.QueryString["modelUrl"];
                                //登录政务账号
                                string username = httpListenerContext.Request.QueryString["username"];
                                //政务密码
                                string password = httpListenerContext.Request.QueryString["password"];
                                //当前平台
                                string platform = httpListenerContext.Request.QueryString["bdipCode"];
                                //是否启动软件界面
                                string openBrower = httpListenerContext.Request.QueryString["openBrower"];
                                // fromCode and modelPath taken from QueryString here may be
                                // replaced by the raw-URL parse below.
                                string fromCode = httpListenerContext.Request.QueryString["fromCode"];
                                //模型地址，image/things/0421.data
                                string modelPath = httpListenerContext.Request.QueryString["modelPath"];
                                //-------------------------------------------------------------
                                //协同2.0或3.0
                                string modelName = string.Empty;
                                //项目Id
                                string projectId = httpListenerContext.Request.QueryString["projectId"];
                                //协同树node id: TreeNodeId
                                string modelId = httpListenerContext.Request.QueryString["modelId"];
                                //云平台用户Id: CloudUid
                                string userid = httpListenerContext.Request.QueryString["userid"];

                                // Defaults to this client's own platform code; popup replaces it
                                // with the request's bdipCode. The value is echoed in the response
                                // and selects the configuration file that supplies the CORS
                                // origin.
                                string localClientPlatform = AppData.BdipCode.ToString();
                                // Empty when no user is logged in, so any extraction request with
                                // a non-empty userid then fails the user check.
                                string currentUserId = AppData.MyInfo == null ? string.Empty : AppData.MyInfo.id.ToString();

                                #region 适配协同传递的特殊模型名称和路径地址
                                string strWholeUrl = httpListenerContext.Request.RawUrl;
                                if (strWholeUrl != null && strWholeUrl.Contains("modelName"))
                                {
                                    var arrayPara = strWholeUrl.Split('&', '?');
                                    if (arrayPara != null && arrayPara.Length > 0)
                                    {
                                        foreach (var item in arrayPara)
                                        {
                                            var arrayItem = item.Split('=');
                                            if (arrayItem != null && arrayItem.Length > 0)
                                            {
                                                if (arrayItem[0] == "modelName")
                                                {
                                                    modelName = HttpUtility.UrlDecode(arrayItem.Length > 1 ? arrayItem[1] : string.Empty);
                                                }
                                                if (arrayItem[0] == "modelPath")
                                                {
                                                    modelPath = HttpUtility.UrlDecode(arrayItem.Length > 1 ? arrayItem[1] : string.Empty);
                                                }
                                                if (arrayItem[0] == "fromCode")
                                                {
                                                    fromCode = HttpUtility.UrlDecode(arrayItem.Length > 1 ? arrayItem[1] : string.Empty);
                                                }
                                            }
                                        }
                                    }
                                }
                                #endregion

                                // Overwritten on every request, including with null when the
                                // request has no command parameter.
                                AppData.commandStr = command;
                                if (!string.IsNullOrEmpty(command))
                                {
                                    int code = 200;
                                    // Every command starts as success; only the extraction checks
                                    // below lower it to 201–204.
                                    string msg = ConstantDefine.LocalServerRespCode.成功200.ToString();
                                    if ("popup" == command)
                                    {
                                        // popup makes the caller's platform the effective one, so
                                        // both the login and the JSON reply use the request's
                                        // bdipCode.
                                        localClientPlatform = platform;
                                        code = 200;
                                        if (!string.IsNullOrEmpty(username) && !string.IsNullOrEmpty(password))
                                        {
                                            //自动登录
                                            Instance.OnClickMouseInvokeForLogin("command_popup_login", null, null, null, username, password, command, localClientPlatform);
                                        }
                                    }
                                    // changeService keeps the local platform, raises the popup
                                    // first and then auto-logs in when both credentials are
                                    // present.
                                    if ("changeService" == command)
                                    {
                                        //先弹出窗口
                                        Instance.OnClickMouseInvoke("command_popup", null, null, null);
                                        if (!string.IsNullOrEmpty(username) && !string.IsNullOrEmpty(password))
                                        {
                                            //自动登录
                                            Instance.OnClickMouseInvokeForLogin("command_popup_login", null, null, null, username, password, command, localClientPlatform);
                                        }
                                    }
                                    //提取模型之检查
                                    if ("extractModeCheck" == command || "extractModeGo" == command)
                                    {
                                        // All three of fromCode, modelPath and modelName must be
                                        // non-empty; modelName is only set by the raw-URL parse,
                                        // so a request without a modelName key always gets 201.
                                        if (!string.IsNullOrEmpty(fromCode) && !string.IsNullOrEmpty(modelPath) && !string.IsNullOrEmpty(modelName))
                                        {
                                            // The checks run in a fixed order: platform mismatch
                                            // (202), then user mismatch (203), then file existence
                                            // (204).
                                            if (localClientPlatform != fromCode)
                                            {
                                                code = 202;
                                                msg = ConstantDefine.LocalServerRespCode.平台不匹配202.ToString();
                                            }
                                            else
                                            {
                                                // Ordinal string comparison; a missing userid (null)
                                                // never equals currentUserId, which is never null,
                                                // so the reply is 203 even when nobody is logged in.
                                                if (currentUserId != userid)
                                                {
                                                    code = 203;
                                                    msg = ConstantDefine.LocalServerRespCode.用户名不匹配203.ToString();
                                                }
                                                else
                                                {
                                                    string local3dsvfFullUrl = StringUtil.Combine(AppData.LocalModelFullPath, modelPath, "/");
                                                    // The joined path must both lie under the model
                                                    // folder and be an existing non-empty file;
                                                    // otherwise the reply is 204.
                                                    var exists = IsUnderModelFolder(local3dsvfFullUrl) && FileAccessHelper.ExistsNotNullFile(local3dsvfFullUrl);
                                                    if (exists)
                                                    {
                                                        // extractModeCheck ends here with 200 when the file
                                                        // exists; only extractModeGo goes on to start an
                                                        // extraction.
                                                        if ("extractModeGo" == command)
                                                        {
                                                            string dbids = httpListenerContext.Request.QueryString["dbids"];
                                                            // dbids comes from the query string first; only when
                                                            // it is absent or empty is the request body read as
                                                            // POST form values.
                                                            if (string.IsNullOrEmpty(dbids))
                                                            {
                                                                //暂时兼容POST请求方式
                                                                HttpListenerPostParaHelper helper = new HttpListenerPostParaHelper(httpListenerContext);
                                                                var dict = helper.GetHttpListenerPostValue2(false);
                                                                dbids = dict.ContainsKey("dbids") ? dict["dbids"] + string.Empty : string.Empty;
                                                            }
                                                            if (!string.IsNullOrEmpty(dbids))
                                                            {
                                                                dbids = dbids.Trim();
                                                            }
                                                            // When dbids is empty after trimming, no event is
                                                            // raised but the reply is still 200.
                                                            if (!string.IsNullOrEmpty(dbids))
                                                            {
                                                                ExtractModelInfo model = new ExtractModelInfo
                                                                {
                                                                    Dbids = dbids,
                                                                    ModelName = modelName,
                                                                    Local3dsvfFullUrl = local3dsvfFullUrl,
                                                                    ProjectId = projectId,
                                                                    ModelId = modelId
                                                                };
                                                                // The window is shown before the init event carries
                                                                // the ExtractModelInfo, so the window exists when it
                                                                // receives the model.
                                                                EventBusService.Instance.OnClickMouseInvoke("extract_model_window_show", null, null, null);
                                                                EventBusService.Instance.OnClickMouseInvoke("extract_model_init_open", model, null, null);
                                                            }
                                                        }
                                                    }
                                                    else
                                                    {
                                                        code = 204;
                                                        msg = ConstantDefine.LocalServerRespCode.本地模型文件不存在204.ToString();
                                                    }
                                                }
                                            }
                                        }
                                        else
                                        {
                                            code = 201;
                                            msg = ConstantDefine.LocalServerRespCode.参数错误201.ToString();
                                        }
                                    }

                                    // The three-field reply is the default for all commands;
                                    // serverPort replaces it below with a five-field version.
                                    var respMsg = new RespEntity<int, string, string>(code, msg, localClientPlatform);
                                    requestData = JsonHelper.ConvertToJson(respMsg);

                                    #region 返回服务端口及本地模型目录是否存在
                                    string commandServerPort = "";
                                    // serverPort keeps code and msg at their success defaults and
                                    // adds AppData.serverPort plus "true" or "false" for whether
                                    // the model subfolder exists.
                                    if ("serverPort" == command)
                                    {
                                        commandServerPort = AppData.serverPort;
                                        if (modelUrl != null || modelUrl != "")
                                        {
                                            // The folder is joined with a backslash; it reports
                                            // "true" only when the resulting directory lies under
                                            // the model folder and exists.
                                            string path = AppData.LocalModelFullPath + "\\" + modelUrl;
                                            if (!IsUnderModelFolder(path) || !Directory.Exists(path))
                                            {
                                                var respMsg1 = new RespEntity<int, string, string, string, string>(code, msg, localClientPlatform, commandServerPort, "false");
                                                requestData = JsonHelper.ConvertToJson(respMsg1);
                                            }
                                            else 
                                            {
                                                var respMsg1 = new RespEntity<int, string, string, string, string>(code, msg, localClientPlatform, commandServerPort, "true");
                                                requestData = JsonHelper.ConvertToJson(respMsg1);
                                            }
                                        }
                                    }
                                    #endregion
                                }
                                else
                                {
                                    //默认请求：?path=2
                                    string modelServerPath = AppData.LocalModelFullPath;
                                    // Without a command, the path parameter is resolved under the
                                    // model folder and its files are counted; a path outside the
                                    // folder gives a count of 0.
                                    string fullUrl = StringUtil.Combine(modelServerPath, httpListenerContext.Request.QueryString["path"], "/");
                                    int total = IsUnderModelFolder(fullUrl) ? FileAccessHelper.FindAllSubFileCount(fullUrl, true) : 0;
                                    var respMsg = new RespEntity<int, string>(total, localClientPlatform);
                                    requestData = JsonHelper.ConvertToJson(respMsg);
                                }
                                #region 总开关判断是否允许跨域请求
                                string modelServerUrl = string.Empty;
                                // The allowed origin comes from the server URL in the
                                // configuration file for localClientPlatform; if that file does
                                // not deserialize, the header is sent with an empty value.
                                string appConifgPath = WpfApplicationHelper.GetApplicationConfPath(localClientPlatform);
                                string fileData = FileAccessHelper.ReaderTxtFile(appConifgPath);
                                var configurationInfoModel = JsonHelper.Deserialize<ConfigurationItemEntity>(fileData);
                                if (configurationInfoModel != null)
                                {
                                    modelServerUrl = configurationInfoModel.ReadServelUrl();
                                }
                                httpListenerContext.Response.AddHeader("Access-Control-Allow-Origin", modelServerUrl);
                                #endregion
                                httpListenerContext.Response.AddHeader("Content-Type", "application/json; charset=utf-8");
                                httpListenerContext.Response.AddHeader("Access-Control-Allow-Credentials", "true");
                                httpListenerContext.Response.AddHeader("Access-Control-Allow-Headers", "DNT,X-Mx-ReqToken,Keep-Alive,User-Agent,X-Requested-With,If-Modified-Since,Cache-Control,Content-Type");
                                httpListenerContext.Response.AddHeader("Access-Control-Allow-Methods", "HEAD,GET,POST,PUT,DELETE,OPTIONS");
                                // The JSON is written through a StreamWriter, whose default
                                // encoding is UTF-8 as the Content-Type header states, and the
                                // response is closed so the client receives it.
                                using (var responseWriter = new StreamWriter(httpListenerContext.Response.OutputStream))
                                {
                                    responseWriter.Write(requestData);
                                    responseWriter.Close();
                                    httpListenerContext.Response.Close();
                                }
                            }
                            catch (Exception e)
                            {
                                // Any failure while handling a request is answered with a 500 JSON
                                // body when possible; the thread keeps looping.
                                Console.Write(e.Message);
                                // If GetContext itself threw, for example after Stop closed the
                                // listener, httpListenerContext is null, so the first access
                                // throws and the empty inner catch swallows it.
                                try
                                {
                                    //返回数据格式(超时或者空数据)
                                    if (httpListenerContext.Request != null && httpListenerContext.Request.UrlReferrer != null)
                                    {
                                        string refererAbsoluteUri = httpListenerContext.Request.UrlReferrer.AbsoluteUri;
                                        string refererHost = refererAbsoluteUri.Replace(httpListenerContext.Request.UrlReferrer.AbsolutePath, string.Empty);
                                        httpListenerContext.Response.AddHeader("Access-Control-Allow-Origin", refererHost);
                                    }
                                    else
                                    {
                                        // Without a Referer, a fixed origin is sent instead.
                                        httpListenerContext.Response.AddHeader("Access-Control-Allow-Origin", "http://cloud.example");
                                    }
                                    httpListenerContext.Response.AddHeader("Access-Control-Allow-Credentials", "true");
                                    httpListenerContext.Response.AddHeader("Access-Control-Allow-Headers", "DNT,X-Mx-ReqToken,Keep-Alive,User-Agent,X-Requested-With,If-Modified-Since,Cache-Control,Content-Type");
                                    httpListenerContext.Response.AddHeader("Access-Control-Allow-Methods", "HEAD,GET,POST,PUT,DELETE,OPTIONS");
                                    httpListenerContext.Response.AddHeader("Content-Type", "application/json; charset=utf-8");
                                    using (var responseWriter = new StreamWriter(httpListenerContext.Response.OutputStream))
                                    {
                                        var respMsg = new RespEntity<int, string>(500, "server error");
                                        string requestData = JsonHelper.ConvertToJson(respMsg);
                                        responseWriter.Write(requestData);
                                        responseWriter.Close();
                                        httpListenerContext.Response.Close();
                                    }
                                }
                                catch (Exception)
                                {
                                }
                            }
                        }
                    }
                });
                localThread.Start();
            }
        }
    }
}
