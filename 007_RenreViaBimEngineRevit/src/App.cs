/*
 * Revit external application that builds a ribbon tab at startup from a fixed table of panels and
 * buttons, and offers static license helpers that pass one fixed product key to a license manager.
 * Each button names a command class in this assembly, found under the TransModel.Commands
 * namespace.
 */
using Autodesk.Revit.UI;
using Obmevan.Libs.License;
using Obmevan.Libs.License.Types;
using System.Reflection;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Revit
{
    /// <summary>
    /// 插件入口：Revit 启动时加载（见 RenreVia.BimEngine.Revit.addin），在 RenreVia 选项卡上放置十个命令按钮
    /// </summary>
    public class App : IExternalApplication
    {
        public const string TabName = "RenreVia";

        /// <summary>
        /// Each row is a panel title followed by pairs of command class name and button text, so
        /// every row must have an odd length; the first row makes panel "模型" with two buttons.
        /// </summary>
        private static readonly string[][] Panels =
        {
            new[] { "模型", "BdipCommand", "BDIP导出", "SuanliangCommand", "算量" },
            new[] { "平台", "PlatformCommand", "加固平台", "LicenseCommand", "证书" },
            new[] { "帮助", "HomeCommand", "官网", "BbsCommand", "BIM论坛", "VideoCommand", "帮助视频", "QqCommand", "QQ群", "UpdateCommand", "更新", "AboutCommand", "关于" },
        };

        public Result OnStartup(UIControlledApplication application)
        {
            string assemblyPath = Assembly.GetExecutingAssembly().Location;
            application.CreateRibbonTab(TabName);
            foreach (string[] panel in Panels)
            {
                RibbonPanel ribbonPanel = application.CreateRibbonPanel(TabName, panel[0]);
                // Stepping by two reads one pair per button: panel[i] is the class name and
                // panel[i + 1] is the caption.
                for (int i = 1; i < panel.Length; i += 2)
                {
                    // For example "BdipCommand" becomes
                    // RenreVia.BimEngine.Revit.TransModel.Commands.BdipCommand.
                    string className = typeof(App).Namespace + ".TransModel.Commands." + panel[i];
                    // The class name doubles as the button's internal name, so it must stay unique
                    // within its panel.
                    ribbonPanel.AddItem(new PushButtonData(panel[i], panel[i + 1], assemblyPath, className));
                }
            }
            return Result.Succeeded;
        }

        public Result OnShutdown(UIControlledApplication application)
        {
            return Result.Succeeded;
        }

        #region 授权
        public const string Product = "RenreVia.BimEngine.Revit";

        public static LicenseInfo GetLicenseInfo(bool refresh, object owner)
        {
            // Passes refresh through with the fixed product key.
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
        #endregion
    }
}
