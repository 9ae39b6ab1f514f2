/*
 * Thin wrappers over LicenseManager that pass one fixed product name, so every license lookup,
 * session and dialog here asks about the same product.
 */
using Obmevan.Libs.License;
using Obmevan.Libs.License.Types;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Navisworks.Core.Common
{
    /// <summary>
    /// 插件的授权：读取授权信息、转换时持有授权会话、显示授权窗口
    /// </summary>
    public static class App
    {
        /// <summary>
        /// Changing this name changes the product that all three calls ask LicenseManager about.
        /// </summary>
        public const string Product = "RenreVia.BimEngine.Navisworks";

        public static LicenseInfo GetLicenseInfo(bool refresh, object owner)
        {
            return LicenseManager.GetLicenseInfo(Product, refresh);
        }

        public static LicenseSession CreateSession()
        {
            return LicenseManager.CreateSession(Product);
        }

        public static void ShowLicenseDialog(IWin32Window owner)
        {
            LicenseManager.ShowLicenseDialog(owner, Product);
        }
    }
}
