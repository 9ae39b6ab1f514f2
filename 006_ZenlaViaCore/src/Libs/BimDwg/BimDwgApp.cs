/*
 * Both methods pass the same ProductName to LicenseManager, so a session and the license info
 * always refer to one product key for the DWG engine.
 */
using Obmevan.Libs.License;
using Obmevan.Libs.License.Types;

namespace ZenlaVia.Core.Libs.BimDwg
{
    /// <summary>
    /// DWG引擎的授权
    /// </summary>
    public class BimDwgApp
    {
        /// <summary>
        /// Changing this value changes the license that both CreateSession and GetLicenseInfo ask
        /// for.
        /// </summary>
        public const string ProductName = "RenreVia.BimDwg";

        /// <summary>
        /// 引擎工作期间持有的授权会话
        /// </summary>
        public static LicenseSession CreateSession()
        {
            return LicenseManager.CreateSession(ProductName);
        }

        /// <summary>
        /// 本机的授权信息；refresh 重新读取，owner 为提示的父窗口（未用）
        /// </summary>
        public static LicenseInfo GetLicenseInfo(bool refresh = false, object owner = null)
        {
            return LicenseManager.GetLicenseInfo(ProductName, refresh);
        }
    }
}
