/*
 * Static session data shared by all commands: Init copies the user and server fields from a login
 * entity, and the URL members build login links from them. ApiKind decides between the cloud link
 * built from an API definition and the private server link built from BdipServerUrl. The web
 * addresses come from the plugin settings.
 */
using RenreVia.BimEngine.Revit.Core.Api;
using RenreVia.BimEngine.Revit.Core.Model;

namespace RenreVia.BimEngine.Revit.Core.Common
{
    /// <summary>
    /// 插件运行数据：登录后由 BaseCommand.LoadCache 从桌面端缓存的登录信息填入
    /// </summary>
    public class AppData
    {
        /// <summary>
        /// 桌面端缓存的登录用户（含服务器地址）
        /// </summary>
        public static RenreViaEntity RenreViaEntityInfo { get; set; }

        public static string ApiKind { get; set; }
        public static string BdipCode { get; set; }
        public static string ClientNo { get; set; }

        public static string BdipServerUrl { get; set; }
        public static string BdipModelServerUrl { get; set; }
        public static string BdipCloudServerUrl { get; set; }
        public static string BdipBbsServerUrl { get; set; }

        //官网、帮助视频、历史版本、QQ群
        public static string BimServerUrl => Properties.Settings.Default.BimServerUrl;
        public static string BimHelpServerUrl => Properties.Settings.Default.BimHelpServerUrl;
        public static string BimUpdateServerUrl => Properties.Settings.Default.BimUpdateServerUrl;
        public static string QqGroupKey => Properties.Settings.Default.QqGroupKey;

        public static bool IsApiKind2Cloud
        {
            get
            {
                // Only the exact string "2" counts as cloud; null or any other value means the
                // private server.
                return ApiKind == "2";
            }
        }

        public static string BdipServerVerifyLoginUrl
        {
            get
            {
                // Null when no server URL is known, so callers get null rather than a relative
                // link; {0} and {1} are filled by Get_BdipServerVerifyLoginUrl.
                return BdipServerUrl == null ? null : BdipServerUrl + "/login/VerifyLogin.jsp?loginid={0}&userpassword={1}&logintype=1";
            }
        }

        public static string Get_BdipServerVerifyLoginUrl(string loginid, string password)
        {
            string r = string.Empty;
            // The cloud kind ignores BdipServerUrl and starts from a fixed API definition's URL.
            if (IsApiKind2Cloud)
            {
                r = ApiDefine.CloudBdipGotoModelPage.Url + "?identifier=" + ZenlaVia.Core.Utils.HttpUtil.UrlEncode(loginid) + "&credential=" + ZenlaVia.Core.Utils.HttpUtil.UrlEncode(password);
            }
            else
            {
                r = BdipServerVerifyLoginUrl;
                // Without a server URL the result stays null and string.Format is skipped.
                if (r != null)
                {
                    // Both values are URL-encoded first, so an & or a space in them cannot break
                    // the query string.
                    r = string.Format(r, ZenlaVia.Core.Utils.HttpUtil.UrlEncode(loginid), ZenlaVia.Core.Utils.HttpUtil.UrlEncode(password));
                }
            }
            return r;
        }

        /// <summary>
        /// 从登录信息填入服务器地址
        /// </summary>
        public static void Init(RenreViaEntity entity)
        {
            RenreViaEntityInfo = entity;
            // A null entity sets each of these fields to null, as happens when the cache holds no
            // login.
            ApiKind = entity?.ApiKind;
            BdipCode = entity?.BdipCode;
            BdipServerUrl = entity?.BdipServerUrl;
            BdipModelServerUrl = entity?.BdipModelServerUrl;
            BdipCloudServerUrl = entity?.BdipCloudServerUrl;
            BdipBbsServerUrl = entity?.BdipBbsServerUrl;
        }
    }
}
