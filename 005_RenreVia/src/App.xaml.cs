/*
 * The startup steps run in a fixed order on the UI thread: base startup, working directory, thread
 * culture, core init and the download-state path, then the main window. Only after that does the
 * code choose between protocol auto-login and starting the local bridge.
 */
using System;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Windows;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Task;
using ZenlaVia.Core.Utils;

namespace RenreVia
{
    /// <summary>
    /// 程序入口：工作目录设为程序所在目录（图片从工作目录加载），核心库初始化（配置文件到 AppData），
    /// 显示主窗口（先登录），再处理 RenreVia:// 协议参数，启动本地桥
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// 当前语言：zh-CN、en-US、zh-HK、ru-RU
        /// </summary>
        public static string Language = "zh-CN";

        /// <summary>
        /// 切换界面语言：界面文字由 LanguageService 的 command_change_lang 事件更新，这里同步线程的区域设置
        /// </summary>
        public static void UpdateLanguage()
        {
            // new CultureInfo throws for an unknown name, so Language must hold a valid culture
            // tag.
            CultureInfo culture = new CultureInfo(Language);
            // Only the calling thread's culture changes; other threads keep their own.
            Thread.CurrentThread.CurrentCulture = culture;
            Thread.CurrentThread.CurrentUICulture = culture;
        }

        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);
            // BaseDirectory is the exe's folder, so relative paths resolve beside the program
            // wherever it was launched from.
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            UpdateLanguage();

            WpfApplicationHelper.Step1_Init(null);
            // 每个用户的模型下载状态存放在程序目录的 DownState 下
            ProjecModelService.DownStateFilePath = Path.Combine(WpfApplicationHelper.ApplicationPath, "DownState") + Path.DirectorySeparatorChar;

            // The window is created, set as MainWindow and shown before any argument handling.
            UI.Win.MainWindow mainWindow = new UI.Win.MainWindow();
            MainWindow = mainWindow;
            mainWindow.Show();

            // 由浏览器通过 RenreVia:// 协议启动：弹出并自动登录（本地桥在登录后启动）；否则本地桥现在启动
            if (e.Args.Length > 0 && e.Args[0].StartsWith("RenreVia://", StringComparison.OrdinalIgnoreCase))
            {
                // The prefix test ignores case and looks only at the first argument; the whole
                // argument is passed on.
                LocalHttpServerService.Instance.AutomaticLoginRunning(e.Args[0]);
            }
            else
            {
                // With no arguments, or a first argument without the prefix, the bridge starts
                // right away.
                LocalHttpServerTask.Instance.StartTask();
            }
        }
    }
}
