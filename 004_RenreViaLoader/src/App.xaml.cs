/*
 * Copies the startup arguments into the shared AppData flags before WPF startup goes on, so the
 * rest of the loader can pick the uninstall or upgrade path.
 */
using RenreViaLoader.Core.Commons;
using System.Linq;
using System.Windows;

namespace RenreViaLoader
{
    public partial class App : Application
    {
        protected override void OnStartup(StartupEventArgs e)
        {
            // 卸载项：UninstallString "...\RenreViaLoader.exe" "-uninstall"
            AppData.IsCallbyUninstall = e.Args.Contains("-uninstall");
            // 升级：新的安装程序调用旧的卸载程序，加 "-upgrade"，卸载后退出
            AppData.IsCallbyUninstallNow = e.Args.Contains("-upgrade");
            base.OnStartup(e);
        }
    }
}
