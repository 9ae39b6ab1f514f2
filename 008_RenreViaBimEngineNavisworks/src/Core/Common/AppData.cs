/*
 * Holds the plug-in's process-wide state in static members: the user and server addresses copied
 * from a cached RenreViaEntity, the conversion settings, and the cloud licensing flag. Init must
 * run before the addresses are read, since ApiDefine and the URL helpers here concatenate them on
 * each call. ApiKind "2" selects the cloud platform, and any other value, null included, takes the
 * supervision-platform path.
 */
using RenreVia.BimEngine.Navisworks.Config;
using RenreVia.BimEngine.Navisworks.Core.Api;
using RenreVia.BimEngine.Navisworks.Core.Model;
using RenreVia.BimEngine.Navisworks.Utility;
using System;
using System.Collections.Generic;
using System.Linq;

namespace RenreVia.BimEngine.Navisworks.Core.Common
{
    /// <summary>
    /// 插件运行期数据：当前登录用户（桌面端缓存）、平台地址、云端授权状态
    /// </summary>
    public class AppData
    {
        /// <summary>
        /// 转换时读取的配置
        /// </summary>
        public static AppConfig appConfig;

        /// <summary>
        /// 云端授权："false" 表示已到期或本机未绑定，不允许轻量化
        /// </summary>
        public static string isTransformationModel;

        public static string ApiKind { get; set; }

        public static string BdipCode { get; set; }

        public static RenreViaEntity RenreViaEntityInfo { get; set; }

        /// <summary>
        /// 监管平台服务器地址（网页登录）
        /// </summary>
        public static string BdipServerUrl { get; set; }

        /// <summary>
        /// 监管平台模型服务地址，以 / 结尾，如 http://host:port/filebim/
        /// </summary>
        public static string BdipModelServerUrl { get; set; }

        /// <summary>
        /// 云平台地址，不以 / 结尾
        /// </summary>
        public static string BdipCloudServerUrl { get; set; }

        public static bool IsApiKind2Cloud
        {
            get { return ApiKind == "2"; }
        }

        /// <summary>
        /// 取桌面端缓存的登录信息：用户、接口类型和服务器地址
        /// </summary>
        public static void Init(RenreViaEntity entity)
        {
            RenreViaEntityInfo = entity;
            // The null-conditional reads let Init accept a null entity, which sets every field to
            // null and so leaves IsApiKind2Cloud false.
            ApiKind = entity?.ApiKind;
            BdipCode = entity?.BdipCode;
            BdipServerUrl = entity?.BdipServerUrl;
            BdipModelServerUrl = entity?.BdipModelServerUrl;
            BdipCloudServerUrl = entity?.BdipCloudServerUrl;
            // 本地模型路径规则（ZenlaVia.Core 的 PathEntity）按机构编码分目录
            ZenlaVia.Core.Commons.AppData.BdipCode = BdipCode;
        }

        public static string BdipServerVerifyLoginUrlTemplat
        {
            get
            {
                // Get_BdipServerVerifyLoginUrl fills {0} with the login id, {1} with the password
                // and {2} with the page to open after login.
                return BdipServerUrl == null ? null : BdipServerUrl + "/login/VerifyLogin.jsp?loginid={0}&userpassword={1}&logintype=1&gopage={2}";
            }
        }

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
        /// 打开平台查看模型的地址：云端直接登录到模型节点，监管平台登录后跳到项目模型页
        /// </summary>
        public static string Get_BdipServerVerifyLoginUrl(string loginid, string password, string userId, string treeId, string projectid)
        {
            string r = string.Empty;
            if (IsApiKind2Cloud)
            {
                // Only loginid and password are URL-encoded, and userId and treeId are appended as
                // given.
                r = ApiDefine.CloudTornetixGotoModelPage.Url + "?identifier=" + ZenlaVia.Core.Utils.HttpUtil.UrlEncode(loginid) + "&credential=" + ZenlaVia.Core.Utils.HttpUtil.UrlEncode(password) + "&userId=" + userId + "&treeId=" + treeId;
            }
            else
            {
                // The project page URL is built first and inserted as {2} without encoding.
                // string.Format throws ArgumentNullException if either template is null, which
                // happens when Init has not set the addresses.
                r = string.Format(BdipModelServerUrlTemplat, projectid, treeId);
                r = string.Format(BdipServerVerifyLoginUrlTemplat, ZenlaVia.Core.Utils.HttpUtil.UrlEncode(loginid), ZenlaVia.Core.Utils.HttpUtil.UrlEncode(password), r);
            }
            return r;
        }

        /// <summary>
        /// 云端：读取用户的授权到期时间和绑定的硬件编号，设置 isTransformationModel
        /// </summary>
        public static void selectAllById()
        {
            // Outside the cloud mode the result stays null and the method returns without touching
            // isTransformationModel.
            ResultEntity result = null;
            if (IsApiKind2Cloud)
            {
                result = CloudBdipApi.GetAuthorizedTimeById(RenreViaEntityInfo.id);
            }
            if (result == null || !result.ReadIsOk())
            {
                return;
            }
            var list = JsonHelper.DeserializeList<Dictionary<string, string>>(result.data);
            if (list == null || list.Count == 0)
            {
                return;
            }
            // The flag is overwritten on each pass, so when there are several entries the last one
            // decides.
            foreach (var user in list)
            {
                user.TryGetValue("hardId", out string hardid);
                user.TryGetValue("authorizedTime", out string oldTime);
                // 本机的客户端编号须在绑定的硬件编号中
                bool bound = !string.IsNullOrEmpty(hardid) && hardid != "0" && hardid.Split(',').Contains(AppHelper.ClientNo);
                // 网络时间（取不到即不可用），与桌面端一致
                string nowTime = ZenlaVia.Core.Commons.AppData.GetNetDateTime();
                // Only the date part of the network time is compared against the full stored time,
                // so an expiry stored with a time of day stays valid for the rest of that day. An
                // unparseable time throws FormatException out of the method.
                if (string.IsNullOrEmpty(nowTime) || string.IsNullOrEmpty(oldTime) || oldTime == "0" || Convert.ToDateTime(nowTime).Date > Convert.ToDateTime(oldTime))
                {
                    //到期
                    isTransformationModel = "false";
                }
                else
                {
                    isTransformationModel = bound ? "true" : "false";
                }
            }
        }
    }
}
