/*
 * Holds the client's process-wide settings and session state as static members, so all callers
 * read and write the same values without passing an instance around. InitByConfigurationItem fills
 * most of them from a configuration entity and should run before the URL builders, which derive
 * their results from ApiKind, BdipServerUrl, BdipModelServerUrl and the ports it sets. Several
 * properties fall back to an app.config entry or a built-in default when first read, and the port
 * setters replace out-of-range values with defaults. Each login and model-page builder branches on
 * IsApiKind2Cloud between a cloud form and a template-formatted server form. selectAllById sets
 * isTransformationModel to "true" or "false" from the network date, the authorization expiry and
 * the bound hardware ids.
 */
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Model.Conf;
using ZenlaVia.Core.Model.ModelTrans;
using ZenlaVia.Core.Model.Version;
using ZenlaVia.Core.Model.Vto;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Utils;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Net;

namespace ZenlaVia.Core.Commons
{
    public class AppData
    {
        public static bool EnableDebug = false;
        /// <summary>
        /// Backing fields for the lazily defaulted or range-checked properties below; null, empty
        /// or 0 means the default has not been applied yet.
        /// </summary>
        private static string bdipConfigServerUrl;
        private static string localModelPath;
        private static string localServerUrl;
        private static string bdipCloudServerUrl;
        private static string hongWaAuthUrl;
        private static string qqAuthUrl;
        private static string weixinAuthUrl;
        private static int localServerPort = 0;
        private static List<string> initBdipCodeList;
        private static int localServerPort1 = 0;
        private static int localServerPort2 = 0;
        private static int localHttpServerPort;
        private static string localHttpServerUrlPrex;
        private static string openBrowerWindowStr;
        /// <summary>
        /// These flags keep boolean-like state as text such as "false"; only isClick_advanceSearch
        /// starts with a value, the others start as null.
        /// </summary>
        public static string commandStr, isClick_advanceSearch = "false", isOpenBrowerStr;
        public static int changeNumber = 0;
        public static bool isStartUp;
        public static string jsonStrLogin = null;
        public static RenreViaEntity renreViaEntity = null;
        public static string buttonStatus = "";
        public static string PanelStatus;
        public static JArray jarray = new JArray();
        public static List<ProjectModelVto> dataVtoList, projList, projectLvms_search;
        public static JArray getCheckedValue = new JArray();
        public static string searchBind, comboxItem, isTransformationModel, hardIdArray, telephone;
        public static bool isStopCreateUploadTask = false;
        public static bool isShowFailInfo = false;
        public static string isCheckedAll = "";
        public static bool isClickBrowser;

        public static List<string> strList = new List<string>();

        /// <summary>
        /// True only when Callby equals exactly "callby=revit"; the comparison is case-sensitive,
        /// and null or empty gives false.
        /// </summary>
        public static bool CallbyRevit
        {
            get
            {
                return !string.IsNullOrEmpty(Callby) && Callby == "callby=revit";
            }
        }

        public static string CallbyOral
        {
            get; set;
        }
        public static string Callby
        {
            get; set;
        }

        public static bool IsModelTransRunning
        {
            get; set;
        }

        public static string identifier, password, projectid;
        public static JArray jsonFolder, jsonFiles;
        public static string FolderOrFiles, dataInfo, rootStr, path;
        public static Dictionary<string, long> FileList;
        public static bool isClickProjectInfo;
        public static string downloadUrl;
        public static string isBdip;
        public static List<string> FailList;
        public static string serverPort;

        public static string BdipCode
        {
            get; set;
        }

        public static string ApiKind
        {
            get; set;
        }

        public static string BdipName
        {
            get; set;
        }

        /// <summary>
        /// Filled on read while the field is null or empty: the BdipConfigServerUrl app setting is
        /// used, or the built-in default when the setting is absent. A setting that is present but
        /// empty yields an empty result, and assigning null or empty makes the next read repeat the
        /// lookup.
        /// </summary>
        public static string BdipConfigServerUrl
        {
            get
            {
                if (string.IsNullOrEmpty(bdipConfigServerUrl))
                    bdipConfigServerUrl = ConfigurationManager.AppSettings["BdipConfigServerUrl"] ?? "http://cloud.modelhub.example/renrevia/";
                return bdipConfigServerUrl;
            }
            set
            {
                bdipConfigServerUrl = value;
            }
        }

        public static RenreViaEntity RenreViaEntityInfo
        {
            get; set;
        }

        public static ProxySetEntity ProxySetInfo
        {
            get; set;
        }

        public static UserDto MyInfo
        {
            get; set;
        }

        public static string ClientNo
        {
            get; set;
        }

        public static string AppVersion
        {
            get; set;
        }
        public static long AppVersionId
        {
            get; set;
        }
        public static int AppVer1
        {
            get; set;
        }
        public static int AppVer2
        {
            get; set;
        }
        public static string AppName
        {
            get; set;
        }
        public static string AppCopyRight
        {
            get; set;
        }

        public static string UserLoginid
        {
            get; set;
        }
        public static string UserPassword
        {
            get; set;
        }
        /// <summary>
        /// A null or empty assignment is replaced by the fixed fallback folder name, so once
        /// assigned the value is never empty; before any assignment the getter returns null.
        /// </summary>
        public static string LocalModelPath
        {
            get => localModelPath; set
            {
                if (string.IsNullOrEmpty(value))
                    localModelPath = "wendang";
                else
                    localModelPath = value;
            }
        }
        public static string LocalModelFullPath
        {
            get; set;
        }
        /// <summary>
        /// Plain concatenation with no separator check: a LocalModelFullPath of "C:\data" gives
        /// "C:\data/modeltrans/", and a null LocalModelFullPath gives just "/modeltrans/".
        /// </summary>
        public static string LocalModelFullModelTransPath
        {
            get
            {
                return LocalModelFullPath + "/modeltrans/";
            }
        }
        /// <summary>
        /// Built on LocalModelFullModelTransPath, so any change to LocalModelFullPath shows up here
        /// and in the transfer path on the next read.
        /// </summary>
        public static string LocalModelFullModelTransPath_Down
        {
            get
            {
                return LocalModelFullModelTransPath + "/down/";
            }
        }
        public static string LocalModelFullModelTransPath_Transfer
        {
            get
            {
                return LocalModelFullModelTransPath + "/transfer/";
            }
        }
        /// <summary>
        /// Values of 1000 or less, or 65536 or more, are replaced by 8000, so an assigned port
        /// always lies in 1001..65535; setting 0 stores 8000, setting 8080 keeps 8080. Before any
        /// assignment the getter returns 0.
        /// </summary>
        public static int LocalServerPort
        {
            get => localServerPort; set
            {
                if (value <= 1000 || value >= 65536)
                    localServerPort = 8000;
                else
                    localServerPort = value;
            }
        }
        /// <summary>
        /// Same range rule as LocalServerPort, with 8019 as the replacement value.
        /// </summary>
        public static int LocalServerPort1
        {
            get => localServerPort1; set
            {
                if (value <= 1000 || value >= 65536)
                    localServerPort1 = 8019;
                else
                    localServerPort1 = value;
            }
        }
        /// <summary>
        /// Same range rule as LocalServerPort, with 8009 as the replacement value.
        /// </summary>
        public static int LocalServerPort2
        {
            get => localServerPort2; set
            {
                if (value <= 1000 || value >= 65536)
                    localServerPort2 = 8009;
                else
                    localServerPort2 = value;
            }
        }
        /// <summary>
        /// The stored value keeps the #port# placeholder and each read substitutes the current
        /// LocalServerPort, so changing the port later changes the returned URL; with port 8000 the
        /// placeholder in the default template becomes 8000. An assigned URL without the
        /// placeholder is returned unchanged.
        /// </summary>
        public static string LocalServerUrl
        {
            get
            {
                if (string.IsNullOrEmpty(localServerUrl))
                    localServerUrl = "http://localhost:#port#/filebim/";
                return localServerUrl.Replace("#port#", LocalServerPort.ToString());
            }
            set
            {
                if (string.IsNullOrEmpty(value))
                    localServerUrl = "http://localhost:#port#/filebim/";
                else
                    localServerUrl = value;
            }
        }
        public static string BdipServerUrl
        {
            get; set;
        }

        public static string BdipModelServerUrl
        {
            get; set;
        }
        /// <summary>
        /// Only null triggers the default here; an assigned empty string is kept and returned as
        /// is, unlike the properties that test IsNullOrEmpty.
        /// </summary>
        public static string BdipCloudServerUrl
        {
            get
            {
                if (bdipCloudServerUrl == null)
                {
                    bdipCloudServerUrl = "http://cloud.modelhub.example";
                }
                return bdipCloudServerUrl;
            }
            set => bdipCloudServerUrl = value;
        }
        public static string ProgramWorkFilePath
        {
            get; set;
        }

        /// <summary>
        /// Returns a composite-format template with {0} for the login id and {1} for the password,
        /// or null while BdipServerUrl is unset; the two-argument Get_BdipServerVerifyLoginUrl
        /// fills it.
        /// </summary>
        public static string BdipServerVerifyLoginUrl
        {
            get
            {
                return BdipServerUrl == null ? null : BdipServerUrl + "/login/VerifyLogin.jsp?loginid={0}&userpassword={1}&logintype=1";
            }
        }
        /// <summary>
        /// Same template with a third placeholder {2} for the language id, filled by
        /// Get_HKServerVerifyLoginUrl.
        /// </summary>
        public static string HKServerVerifyLoginUrl
        {
            get
            {
                return BdipServerUrl == null ? null : BdipServerUrl + "/login/VerifyLogin.jsp?loginid={0}&userpassword={1}&logintype=1&islanguid={2}";
            }
        }
        /// <summary>
        /// In cloud mode the language id is ignored and the cloud goto-model page gets URL-encoded
        /// identifier and credential parameters; otherwise the server template is formatted with
        /// the encoded login and password and the language id as given. Outside cloud mode the
        /// result is null while BdipServerUrl is unset.
        /// </summary>
        public static string Get_HKServerVerifyLoginUrl(string loginid, string password, string languageid)
        {
            string r = string.Empty;
            if (IsApiKind2Cloud)
            {
                r = ApiDefine.CloudBdipGotoModelPage.Url + "?identifier=" + HttpUtil.UrlEncode(loginid) + "&credential=" + HttpUtil.UrlEncode(password);
            }
            else
            {
                r = HKServerVerifyLoginUrl;
                if (r != null)
                {
                    r = string.Format(r, HttpUtil.UrlEncode(loginid), HttpUtil.UrlEncode(password), languageid);
                }
            }
            return r;
        }
        /// <summary>
        /// Only cloud mode has a registration page; every other ApiKind gets an empty string rather
        /// than null.
        /// </summary>
        public static string BdipRegesterUrl
        {
            get
            {
                if (IsApiKind2Cloud)
                {
                    return BdipCloudServerUrl + "/page/bdip/user/logins?isJumpPage=true";
                }
                else
                {
                    return string.Empty;
                }
            }
        }
        /// <summary>
        /// The {2} placeholder takes a go-to page; the five-argument Get_BdipServerVerifyLoginUrl
        /// fills it with the formatted BdipModelServerUrlTemplat.
        /// </summary>
        public static string BdipServerVerifyLoginUrlTemplat
        {
            get
            {
                return BdipServerUrl == null ? null : BdipServerUrl + "/login/VerifyLogin.jsp?loginid={0}&userpassword={1}&logintype=1&gopage={2}";
            }
        }

        /// <summary>
        /// Replaces every occurrence of filebim in the model server URL and appends the page with
        /// {0} for the project id and {1} for the lvm id; a base "X/filebim" becomes
        /// "X/4DAnalog/indexs.jsp?projectid={0}&amp;lvmid={1}". A null or empty base is returned
        /// unchanged.
        /// </summary>
        public static string BdipModelServerUrlTemplat
        {
            get
            {
                string r = BdipModelServerUrl;
                if (!string.IsNullOrEmpty(r))
                {
                    r = r.Replace("filebim", "4DAnalog/") + "indexs.jsp?projectid={0}&lvmid={1}";
                }
                return r;
            }
        }
        /// <summary>
        /// Cloud mode always yields a URL; outside it the result is null when BdipServerUrl is
        /// unset, otherwise the VerifyLogin template filled with the encoded login and password.
        /// </summary>
        public static string Get_BdipServerVerifyLoginUrl(string loginid, string password)
        {
            string r = string.Empty;
            if (IsApiKind2Cloud)
            {
                r = ApiDefine.CloudBdipGotoModelPage.Url + "?identifier=" + HttpUtil.UrlEncode(loginid) + "&credential=" + HttpUtil.UrlEncode(password);
            }
            else
            {
                r = BdipServerVerifyLoginUrl;
                if (r != null)
                {
                    r = string.Format(r, HttpUtil.UrlEncode(loginid), HttpUtil.UrlEncode(password));
                }
            }
            return r;
        }

        /// <summary>
        /// Outside cloud mode the model page URL is formatted first and then placed, without
        /// encoding, as the gopage argument of the login template. string.Format throws
        /// ArgumentNullException if either template is null, that is when BdipModelServerUrl or
        /// BdipServerUrl is null. In cloud mode projectid is ignored and userId and treeId are
        /// appended without encoding.
        /// </summary>
        public static string Get_BdipServerVerifyLoginUrl(string loginid, string password, string userId, string treeId, string projectid)
        {
            string r = string.Empty;
            if (IsApiKind2Cloud)
            {
                r = ApiDefine.CloudBdipGotoModelPage.Url + "?identifier=" + HttpUtil.UrlEncode(loginid) + "&credential=" + HttpUtil.UrlEncode(password) + "&userId=" + userId + "&treeId=" + treeId ?? "";
            }
            else
            {
                r = string.Format(BdipModelServerUrlTemplat, projectid, treeId);
                r = string.Format(BdipServerVerifyLoginUrlTemplat, HttpUtil.UrlEncode(loginid), HttpUtil.UrlEncode(password), r);
            }
            return r;
        }
        /// <summary>
        /// Builds the same URL as the five-argument Get_BdipServerVerifyLoginUrl and appends
        /// splitModel in lowercase at the very end in both modes; splitModel true adds
        /// "&amp;splitModel=true".
        /// </summary>
        public static string Get_BdipServerExtractModelUrl(string loginid/*编码*/, string password/*密码*/, string userId/*用户ID*/, string treeId/*树ID*/, string projectid, bool splitModel)
        {
            string r = string.Empty;
            if (IsApiKind2Cloud)
            {
                r = ApiDefine.CloudBdipGotoModelPage.Url + "?identifier=" + HttpUtil.UrlEncode(loginid) + "&credential=" + HttpUtil.UrlEncode(password) + "&userId=" + userId + "&treeId=" + treeId ?? "";
            }
            else
            {
                r = string.Format(BdipModelServerUrlTemplat, projectid, treeId);
                r = string.Format(BdipServerVerifyLoginUrlTemplat, HttpUtil.UrlEncode(loginid), HttpUtil.UrlEncode(password), r);
            }
            r += "&splitModel=" + splitModel.ToString().ToLower();//SplitModel
            return r;
        }
        /// <summary>
        /// Exact match on the string "2"; null or any other value selects the server-template paths
        /// in the URL builders and skips the authorization fetch in selectAllById.
        /// </summary>
        public static bool IsApiKind2Cloud
        {
            get
            {
                return ApiKind == "2";
            }
        }
        /// <summary>
        /// HongWa login is enabled exactly when cloud mode is on.
        /// </summary>
        public static bool IsEnableLoginTypeHongWa
        {
            get
            {
                return IsApiKind2Cloud;
            }
        }
        /// <summary>
        /// The built-in default is applied on read whenever the field is null or empty, so
        /// assigning an empty string brings the default back.
        /// </summary>
        public static string HongWaAuthUrl
        {
            get
            {
                if (string.IsNullOrEmpty(hongWaAuthUrl))
                {
                    hongWaAuthUrl = "http://open.hwbim.com/oauth2/v1/login/00000000-0000-0000-0000-000000000000?state=";
                }
                return hongWaAuthUrl;
            }
            set
            {
                hongWaAuthUrl = value;
            }
        }
        /// <summary>
        /// Same default rule as HongWaAuthUrl.
        /// </summary>
        public static string QqAuthUrl
        {
            get
            {
                if (string.IsNullOrEmpty(qqAuthUrl))
                {
                    qqAuthUrl = "http://cloud.modelhub.example/user/qqLogin?clientToken=";
                }
                return qqAuthUrl;
            }
            set
            {
                qqAuthUrl = value;
            }
        }
        /// <summary>
        /// Same default rule as HongWaAuthUrl.
        /// </summary>
        public static string WeixinAuthUrl
        {
            get
            {
                if (string.IsNullOrEmpty(weixinAuthUrl))
                {
                    weixinAuthUrl = "http://cloud.modelhub.example/user/oAuthWeixin?clientToken=";
                }
                return weixinAuthUrl;
            }
            set
            {
                weixinAuthUrl = value;
            }
        }
        /// <summary>
        /// Parsed once from the comma-separated InitBdipCodeList app setting with empty entries
        /// dropped, so "a,,b" gives a and b. When the setting is missing or empty the field stays
        /// null and the setting is read again on every access.
        /// </summary>
        public static List<string> InitBdipCodeList
        {
            get
            {
                if (initBdipCodeList == null)
                {
                    string list = ConfigurationManager.AppSettings["InitBdipCodeList"];
                    if (!string.IsNullOrEmpty(list))
                    {
                        var codes = list.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                        if (codes != null)
                        {
                            initBdipCodeList = codes.ToList();
                        }
                    }
                }
                return initBdipCodeList;
            }
            set => initBdipCodeList = value;
        }
        /// <summary>
        /// A missing or empty setting counts as true, as does "1"; any other stored value is false.
        /// The setter stores "1" or "2" through AppConfigHelper.
        /// </summary>
        public static bool RememberMe
        {
            get
            {
                string v = ConfigurationManager.AppSettings["RememberMe"];
                return string.IsNullOrEmpty(v) || v == "1";
            }
            set
            {
                var v = value ? "1" : "2";
                AppConfigHelper.SaveAppSetting("RememberMe", v);
            }
        }
        /// <summary>
        /// Same encoding as RememberMe under the RememberStartUp key.
        /// </summary>
        public static bool RememberStartUp
        {
            get
            {
                string v = ConfigurationManager.AppSettings["RememberStartUp"];
                return string.IsNullOrEmpty(v) || v == "1";
            }
            set
            {
                var v = value ? "1" : "2";
                AppConfigHelper.SaveAppSetting("RememberStartUp", v);
            }
        }
        /// <summary>
        /// Zero or a negative value is treated as unset and replaced by 51888 on read; unlike the
        /// LocalServerPort setters, no upper bound is checked.
        /// </summary>
        public static int LocalHttpServerPort
        {
            get
            {
                if (!(localHttpServerPort > 0))
                {
                    localHttpServerPort = 51888;
                }
                return localHttpServerPort;
            }
            set => localHttpServerPort = value;
        }
        /// <summary>
        /// Built once from LocalHttpServerPort while empty and then kept, so a later port change
        /// does not alter it. Because it is built on read, an empty configured prefix picks up the
        /// port that InitByConfigurationItem assigns right after it, provided nothing reads it in
        /// between.
        /// </summary>
        public static string LocalHttpServerUrlPrex
        {
            get
            {
                if (string.IsNullOrEmpty(localHttpServerUrlPrex))
                {
                    localHttpServerUrlPrex = string.Format("http://127.0.0.1:{0}/RenreVia/", LocalHttpServerPort);
                }
                return localHttpServerUrlPrex;
            }
            set => localHttpServerUrlPrex = value;
        }
        public static ModelTransEntity ModelTransEntityData
        {
            get; set;
        }

        public static string HelpVideoUrlDiffModel
        {
            get
            {
                return "http://static.cloud.modelhub.example/helpVideo/compare.html";
            }
        }
        public static string HelpVideoUrlMergeModel
        {
            get
            {
                return "http://static.cloud.modelhub.example/helpVideo/merge.html";
            }
        }
        public static string HelpVideoUrlDwgModel
        {
            get
            {
                return "http://static.cloud.modelhub.example/helpVideo/CAD.html";
            }
        }
        public static string HelpVideoUrlExtractModel
        {
            get
            {
                return "http://static.cloud.modelhub.example/helpVideo/extract.html";
            }
        }
        /// <summary>
        /// BdipCode must be set before reading this, since ToLower on null throws; a null MyInfo
        /// gives an empty user id.
        /// </summary>
        public static string TongjiHeartbeatUrl
        {
            get
            {
                string r = string.Format("http://tongji.modelhub.example/renrevia/{0}/heartbeat.html?userid={1}&AppVersionId={2}", BdipCode.ToLower(), MyInfo == null ? string.Empty : (MyInfo.id + string.Empty), AppVersionId);
                return r;
            }
        }
        public static string AgreementLicenseUrl
        {
            get
            {
                return "https://cloud.modelhub.example/page/bdip/user/agreement";
            }
        }

        /// <summary>
        /// Replaces OnlineVersionEntity with the result of the cloud version query; a null result
        /// clears any earlier entity, and IsLocalVersionEntityNew then returns false.
        /// </summary>
        public static VersionEntity RefreshOnlineEntity()
        {
            OnlineVersionEntity = CloudBdipApi.GetRenreViaVersion(null);
            return OnlineVersionEntity;
        }

        public static VersionEntity OnlineVersionEntity
        {
            get; set;
        }

        /// <summary>
        /// True when the online current version number is greater than AppVersionId: online 105
        /// against local 104 gives true, equal numbers give false, and a missing entity or version
        /// gives false.
        /// </summary>
        public static bool IsLocalVersionEntityNew
        {
            get
            {
                return OnlineVersionEntity != null && OnlineVersionEntity.currentVersion != null && OnlineVersionEntity.currentVersion.number > AppVersionId;
            }
        }

        /// <summary>
        /// Returns false only for a null argument; otherwise copies each value through the property
        /// setters, so port range checks and the path fallback apply during the copy.
        /// </summary>
        public static bool InitByConfigurationItem(ConfigurationItemEntity configurationItemEntity)
        {
            if (configurationItemEntity == null) return false;
            ApiKind = configurationItemEntity.ApiKind;
            BdipCode = configurationItemEntity.BdipCode;
            BdipName = configurationItemEntity.BdipName;
            BdipModelServerUrl = configurationItemEntity.BdipModelServerUrl;
            LocalModelPath = configurationItemEntity.LocalModelPath;
            LocalModelFullPath = configurationItemEntity.LocalModelFullPath;
            LocalModelPath = configurationItemEntity.LocalModelPath;
            LocalServerPort = configurationItemEntity.LocalServerPort;
            LocalServerPort1 = configurationItemEntity.LocalServerPort1;
            LocalServerPort2 = configurationItemEntity.LocalServerPort2;
            LocalServerUrl = configurationItemEntity.LocalServerUrl;
            BdipServerUrl = configurationItemEntity.BdipServerUrl;
            AppVersion = configurationItemEntity.AppVersion;
            AppName = configurationItemEntity.AppName;
            AppCopyRight = configurationItemEntity.AppCopyRight;
            AppVer1 = configurationItemEntity.AppVer1;
            AppVer2 = configurationItemEntity.AppVer2;
            BdipCloudServerUrl = configurationItemEntity.BdipCloudServerUrl;
            LocalHttpServerUrlPrex = configurationItemEntity.LocalHttpServerUrlPrex;
            LocalHttpServerPort = configurationItemEntity.LocalHttpServerPort;

            // Turns LocalModelFullPath into an absolute path: a value containing a colon or
            // starting with a slash is kept, anything else is joined to the application path with
            // a backslash, so "models" becomes the application path plus "\models". A null
            // configured path throws NullReferenceException here.
            LocalModelFullPath = (LocalModelFullPath.Contains(":") || LocalModelFullPath.StartsWith("/") ? LocalModelFullPath : (WpfApplicationHelper.ApplicationPath + "\\" + LocalModelFullPath));
            return true;
        }

        public static string OpenBrowerWindowStr
        {
            get => openBrowerWindowStr;
            set => openBrowerWindowStr = value;
        }

        /// <summary>
        /// Reads the HTTP Date header of the NetDateTimeUrl setting, or the built-in fallback host,
        /// as a network clock with a 3-second timeout. Any exception, including a timeout or an
        /// error status, returns an empty string, as does a response without a Date header; the
        /// finally block aborts the request and closes the response on every path.
        /// </summary>
        public static string GetNetDateTime()
        {
            WebRequest wr = null;
            WebResponse ws = null;
            WebHeaderCollection whc = null;
            string strDateTime = string.Empty;
            try
            {
                wr = WebRequest.Create(ConfigurationManager.AppSettings["NetDateTimeUrl"] ?? "http://203.0.113.10");
                wr.Timeout = 3000;
                wr.Credentials = CredentialCache.DefaultCredentials;
                ws = wr.GetResponse();
                whc = ws.Headers;
                // Keys are compared case-sensitively, so only a header spelled exactly Date is
                // taken.
                foreach (string key in whc.AllKeys)
                {
                    if (key == "Date")
                    {
                        strDateTime = whc[key];
                    }
                }
                return strDateTime;
            }
            catch (Exception)
            {
                return strDateTime;
            }
            finally
            {
                if (wr != null)
                {
                    wr.Abort();
                }
                if (ws != null)
                {
                    ws.Close();
                }
                if (whc != null)
                {
                    whc.Clear();
                }
            }
        }

        /// <summary>
        /// Records are fetched for MyInfo.id only in cloud mode, so MyInfo must be set then; in
        /// other modes result stays null and isTransformationModel is left untouched. The network
        /// date is read once, and every record is evaluated against it and overwrites
        /// isTransformationModel, so the last record decides the final value.
        /// </summary>
        public static void selectAllById()
        {
            string StrDateTime = GetNetDateTime();
            ResultEntity result = null;
            if (IsApiKind2Cloud)
            {
                result = CloudBdipApi.GetAuthorizedTimeById(MyInfo.id);
            }


            if (result != null)
            {
                var list = JsonHelper.DeserializeList<Model.CloudApi.BimUser>(result.data);
                if (list != null && list.Count > 0)
                {
                    list.ForEach(user =>
                    {
                        string hardid = user.hardId;
                        int number = user.bindNumber;
                        string oldTime = user.authorizedTime;
                        // Without a network date the record counts as unusable; the return only
                        // ends this lambda call, and each later record does the same.
                        if (string.IsNullOrEmpty(StrDateTime)) { isTransformationModel = "false"; return; } //取不到网络时间：不可用
                        // Only the calendar date is kept, so the expiry check works by day and a
                        // record expiring on the current day is still valid.
                        string nowTime = Convert.ToDateTime(StrDateTime).ToString("yyyy-MM-dd");
                        string ClientNo2 = ClientNo;


                        byte[] Base64 = null;
                        // Base64 text in ClientNo is treated as RSA-encrypted and decrypted with
                        // the RsaPrivateKeyXml setting; the result is written back to ClientNo, so
                        // later records and later calls see the decrypted value.
                        if (InstallService.Instance.IsBase64(ClientNo2, out Base64))
                        {
                            string key = ConfigurationManager.AppSettings["RsaPrivateKeyXml"];
                            ClientNo2 = ProjecModelService.Instance.RSADecrypt(key, ClientNo2);
                        }
                        ClientNo = ClientNo2;
                        string condition = "false";
                        string[] hardids = null;
                        // A null, empty or "0" hardId leaves condition as "false"; otherwise it is
                        // this client's index in the comma-separated list as text, so hardId "A,B"
                        // with client B gives "1" and an absent client gives "-1". Entries are not
                        // trimmed, so "A, B" does not match B.
                        if (hardid != null && hardid != "" && hardid != "0")
                        {
                            hardids = hardid.Split(',');
                            condition = Array.IndexOf(hardids, ClientNo2) + "";
                        }


                        // A null, empty or "0" authorizedTime yields false; an unparsable value
                        // makes Convert.ToDateTime throw FormatException, which nothing here
                        // catches.
                        if (oldTime != "" && oldTime != null && oldTime != "0")
                        {
                            var int1 = Convert.ToDateTime(oldTime);
                            var int2 = Convert.ToDateTime(nowTime);
                            // Expired when the current date is strictly after the authorized time;
                            // otherwise the record is usable only when the client number was found
                            // among its bound hardware ids.
                            if (int2 > int1)
                            {
                                //到期
                                isTransformationModel = "false";
                            }
                            else
                            {
                                if (condition != "-1" && condition != "false")
                                {
                                    //根据硬件ID任然能用
                                    isTransformationModel = "true";
                                }
                                else
                                {
                                    //绑定硬件ID不能用
                                    isTransformationModel = "false";
                                }
                            }
                        }
                        else
                        {
                            isTransformationModel = "false";
                        }
                    });
                }
            }
        }
    }
}
