/*
 * Hosts both the login view and the main view and switches between them. ShowLogin shrinks the
 * window and rebinds the login panel; ShowMain enlarges it, starts the background tasks and binds
 * the topbar, left menu and right panel. Child controls report login, logout, menu and close
 * through OnClickMouse; handlers for the singleton services post their work to the dispatcher
 * before touching controls. A non-null AppData.MyInfo marks a logged-in session and decides
 * whether tasks are stopped, an account is reused or the message page opens.
 */
using System;
using System.Windows;
using RenreVia.Common;
using RenreVia.Utils;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model.Extract;
using ZenlaVia.Core.Model.Upload;
using ZenlaVia.Core.Model.Version;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Task;
using ZenlaVia.Core.Task.Trans;
using ZenlaVia.Core.Utils;

namespace RenreVia.UI.Win
{
    /// <summary>
    /// 主窗口：登录前显示登录面板（小窗），登录后显示 Topbar、LeftMenu、RightMainPanel（大窗）
    /// </summary>
    public partial class MainWindow : BaseWindow
    {
        public MainWindow()
        {
            InitializeComponent();
            AskBeforeClose = true;
            // NotificationWindow reaches this instance through WindowCacheHelper to open the
            // message panel.
            WindowCacheHelper.MainWindowInstance = this;
            PopupWindowHelper.MainWindow = this;

            closeMinMaxBar.OnClickMouse += CloseMinMaxBar_OnClickMouse;
            login.OnClickMouse += Login_OnClickMouse;
            topbar.OnClickMouse += Topbar_OnClickMouse;
            // Topbar 在加载时启动状态灯的计时器；登录前不需要（登录缓存也在登录后才写）
            topbar.Loaded += (sender, e) => { if (AppData.MyInfo == null) topbar.StopTimer(); };
            leftMenu.OnClickMouse += LeftMenu_OnClickMouse;
            // 我的模型中的“项目列表”按钮
            rightMainPanel.panelModel.OnClickMouse += LeftMenu_OnClickMouse;

            // Service handlers are attached once and stay for the life of the window, across
            // logins and logouts.
            LocalHttpServerService.Instance.OnClickMouse += LocalHttpServer_OnClickMouse;
            LocalHttpServerService.Instance.OnClickMouseForLogin += LocalHttpServer_OnClickMouseForLogin;
            AutoUpdateService.Instance.OnClickMouse += AutoUpdate_OnClickMouse;
            EventBusService.Instance.OnClickMouse += EventBus_OnClickMouse;
            ModelFileUploadService.Instance.OnClickMouse += ModelFileUpload_OnClickMouse;
            TongjiService.Instance.OnClickMouse += Tongji_OnClickMouse;

            ShowLogin();
        }

        #region 登录、注销

        /// <summary>
        /// 登录界面（小窗）
        /// </summary>
        public void ShowLogin()
        {
            // PanelStatus records the active view: login here, modeltree in ShowMain.
            AppData.PanelStatus = "login";
            topbar.Visibility = Visibility.Collapsed;
            mainGrid.Visibility = Visibility.Collapsed;
            login.Visibility = Visibility.Visible;
            closeMinMaxBar.Status = ConstantDefine.最小化关闭条目_status_登录前;
            // Fullscreen is left first so that the small size takes effect.
            if (WindowHelper.IsFullscreen(this))
                WindowHelper.ExitFullscreen(this);
            Width = ConstantDefine.窗体_小_宽度;
            Height = ConstantDefine.窗体_小_高度;
            // Rebinding reloads the platforms and fills in the remembered account on each return
            // to login.
            login.BindData();
        }

        /// <summary>
        /// 登录成功后的主界面（大窗），并启动后台任务
        /// </summary>
        public void ShowMain()
        {
            AppData.PanelStatus = "modeltree";
            login.Visibility = Visibility.Collapsed;
            topbar.Visibility = Visibility.Visible;
            mainGrid.Visibility = Visibility.Visible;
            closeMinMaxBar.Status = ConstantDefine.最小化关闭条目_status_登录后;
            Width = ConstantDefine.窗体_大_宽度;
            Height = ConstantDefine.窗体_大_高度;
            // Centers the window in the work area; for example, a 1920x1040 work area and a
            // 1200x800 window give Left 360 and Top 120.
            Left = (SystemParameters.WorkArea.Width - Width) / 2;
            Top = (SystemParameters.WorkArea.Height - Height) / 2;

            // Tasks start before the panels are bound and the topbar timer starts after binding;
            // the model menu is then selected as the first page.
            StartTasks();
            topbar.BindData();
            topbar.StartTimer();
            leftMenu.RefreshUserInfo();
            rightMainPanel.BindData(true);
            leftMenu.DoClickSelectMenu(ConstantDefine.菜单_menu_模型);
        }

        public void Logout()
        {
            // Tasks and the status timer stop before user data is cleared; the local HTTP server
            // task is not stopped, so requests still arrive while logged out.
            StopTasks();
            topbar.StopTimer();
            AppData.MyInfo = null;
            AppData.renreViaEntity = null;
            AppData.RenreViaEntityInfo = null;
            AppData.jsonStrLogin = "";
            InstallService.Instance.RegistrySaveLoginInfo("");
            ShowLogin();
        }

        /// <summary>
        /// 登录后启动的后台任务（本地桥登录前已在运行；由协议参数启动时到此才启动）
        /// </summary>
        private void StartTasks()
        {
            BackgroundTask.Instance.StartTask();
            // The local HTTP server task is started only if the server is not already running.
            if (!LocalHttpServerService.Instance.Running)
                LocalHttpServerTask.Instance.StartTask();
            UploadTask.Instance.StartTask();
            DownloadTask.Instance.StartTask();
            UpdateTask.Instance.StartTask();
            AutoUpdateTask.Instance.StartTask();
            TongjiTask.Instance.StartTask();
            if (AppData.IsApiKind2Cloud)
            {
                // 云端转换：下载源模型、转换、上传
                DownLoadTransSourceFileTask.Instance.StartTask();
                ModelTransTask.Instance.StartTask();
                ModelTransUploadTask.Instance.StartTask();
            }
        }

        /// <summary>
        /// 注销、退出时停止后台任务（本地桥在注销后继续运行）
        /// </summary>
        public void StopTasks()
        {
            // Stops in the reverse of the StartTasks order, leaving out the local HTTP server
            // task; the three conversion tasks get StopTask even after a non-cloud login.
            ModelTransUploadTask.Instance.StopTask();
            ModelTransTask.Instance.StopTask();
            DownLoadTransSourceFileTask.Instance.StopTask();
            TongjiTask.Instance.StopTask();
            AutoUpdateTask.Instance.StopTask();
            UpdateTask.Instance.StopTask();
            DownloadTask.Instance.StopTask();
            UploadTask.Instance.StopTask();
            BackgroundTask.Instance.StopTask();
        }

        #endregion

        #region 界面事件

        private void CloseMinMaxBar_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            switch (eventCode)
            {
                // Session tasks stop only when a user is logged in; the local HTTP server task
                // stops in every case, then all windows close.
                case "left_mouse_click_close":
                    if (AppData.MyInfo != null)
                        StopTasks();
                    LocalHttpServerTask.Instance.StopTask();
                    WindowCacheHelper.CloseAllWindow();
                    break;
                // The close bar can also open the platform dropdown of the login panel.
                case "left_mouse_click_select_server":
                    login.ToggleServerList();
                    break;
            }
        }

        private void Login_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            if ("login_success" == eventCode)
            {
                ShowMain();
            }
        }

        private void Topbar_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            switch (eventCode)
            {
                case "menu_click_selected":
                    // 头像、用户名：通过菜单切换，菜单与右侧面板保持一致
                    leftMenu.KeyCode = data + "";
                    break;
                case "left_mouse_click_logout":
                    Logout();
                    break;
            }
        }

        private void LeftMenu_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            switch (eventCode)
            {
                case "menu_click_selected":
                    // Null, non-string or empty data is ignored.
                    string keyCode = data as string;
                    if (string.IsNullOrEmpty(keyCode))
                        return;
                    if (ConstantDefine.菜单_menu_拆模 == keyCode)
                    {
                        // 模型拆分是一次性命令：打开拆分窗口，菜单选中不变
                        WindowCacheHelper.WebWindowInstance.ShowWindow();
                        return;
                    }
                    // KeyCode is set before BindData so the panel shows and binds the same page.
                    rightMainPanel.KeyCode = keyCode;
                    rightMainPanel.BindData(keyCode);
                    break;
                case "left_mouse_click_logout":
                    Logout();
                    break;
                case "left_mouse_click_link_bdipcloud":
                    // The URL is built from the logged-in account and password and opened through
                    // BrowserHelper.
                    BrowserHelper.OpenBrowserUrl(AppData.Get_BdipServerVerifyLoginUrl(AppData.MyInfo.loginid, AppData.MyInfo.password));
                    break;
            }
        }

        #endregion

        /// <summary>
        /// 消息面板（点击桌面提示时）
        /// </summary>
        public void ShowMessages()
        {
            // The window is always brought forward; the message page is selected only when someone
            // is logged in.
            PopupWindow();
            if (AppData.MyInfo != null)
            {
                rightMainPanel.KeyCode = ConstantDefine.菜单_menu_消息;
                rightMainPanel.BindData(ConstantDefine.菜单_menu_消息);
            }
        }

        #region 服务事件（后台线程，转到界面线程）

        private void LocalHttpServer_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            if ("command_popup" == eventCode)
            {
                // Posted to the dispatcher because the window can be changed only on its own
                // thread.
                Dispatcher.BeginInvoke(new Action(PopupWindow));
            }
        }

        /// <summary>
        /// RenreVia:// 或本地桥的 popup / changeService：弹出窗口并用传来的账号登录；同一平台同一账号已登录时只弹出窗口
        /// </summary>
        private void LocalHttpServer_OnClickMouseForLogin(string eventCode, object data, object sender, EventArgs e, string username, string password, string command, string bdipCode)
        {
            if ("command_popup_login" != eventCode)
                return;
            Dispatcher.BeginInvoke(new Action(() =>
            {
                PopupWindow();
                // For the same account with no platform code or the current one, nothing more
                // happens. A different account or platform logs out first so tasks and the cache
                // are reset; for example, account a on P1 receiving a request for a on P2 logs
                // out, then AutoLogin switches to P2 and logs in.
                if (AppData.MyInfo != null && AppData.MyInfo.loginid == username && (string.IsNullOrEmpty(bdipCode) || AppData.BdipCode == bdipCode))
                    return;
                if (AppData.MyInfo != null)
                    Logout();
                login.AutoLogin(bdipCode, username, password);
            }));
        }

        private void PopupWindow()
        {
            // A minimized window is restored before Show and Activate bring it forward.
            if (WindowState == WindowState.Minimized)
                WindowState = WindowState.Normal;
            Show();
            Activate();
        }

        private void AutoUpdate_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            if ("update_new_version" != eventCode)
                return;
            VersionEntity version = data as VersionEntity;
            Dispatcher.BeginInvoke(new Action(() =>
            {
                // 关于菜单换成“有新版本”的图标
                leftMenu.menuAbout.ImageCode = ConstantDefine.菜单_menu_关于;
                // A notice is shown only when the version and its currentVersion are present; for
                // example, version 2.1 with description Fixes gives the text V2.1 Fixes.
                if (version != null && version.currentVersion != null)
                {
                    string title = App.Language.Equals("en-US") ? "New version" : "发现新版本";
                    ControllerHolder.Show("update_new_version", title, "V" + version.currentVersion.version + " " + version.currentVersion.description, 0, false);
                }
            }));
        }

        private void EventBus_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            switch (eventCode)
            {
                // Both codes are posted to the dispatcher because the web window is a UI object.
                case "extract_model_window_show":
                    Dispatcher.BeginInvoke(new Action(() => WindowCacheHelper.WebWindowInstance.ShowWindow()));
                    break;
                case "extract_model_init_open":
                    Dispatcher.BeginInvoke(new Action(() => WindowCacheHelper.WebWindowInstance.InitExtractModel(data as ExtractModelInfo)));
                    break;
            }
        }

        /// <summary>
        /// 模型上传进度：右下角提示窗，按任务号叠放，上传完成后自动隐藏
        /// </summary>
        private void ModelFileUpload_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            UploadTaskEntity one = data as UploadTaskEntity;
            // Only upload events carrying an UploadTaskEntity are shown; only the suceess code
            // counts as done.
            if (one == null || !eventCode.StartsWith("back_service_callback_upload_"))
                return;
            bool done = "back_service_callback_upload_suceess" == eventCode;
            Dispatcher.BeginInvoke(new Action(() =>
            {
                string title = App.Language.Equals("en-US") ? (done ? "Upload finished" : "Uploading") : (done ? "模型上传完成" : "模型上传中");
                // The notice is keyed by task id; a finished upload shows 100 whatever UploadRate
                // holds, and the in-progress notice shows UploadRate.
                ControllerHolder.Show(one.taskid, title, one.modelName, done ? 100 : one.UploadRate, done);
            }));
        }

        /// <summary>
        /// 统计：开始时隐藏的浏览器打开心跳页（页面自己保持心跳），停止时离开
        /// </summary>
        private void Tongji_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            if (EventCodeDefine.统计_开始 != eventCode && EventCodeDefine.统计_停止 != eventCode)
                return;
            // Stop navigates to about:blank, which unloads the heartbeat page; other codes were
            // filtered out above.
            string url = EventCodeDefine.统计_开始 == eventCode ? AppData.TongjiHeartbeatUrl : "about:blank";
            Dispatcher.BeginInvoke(new Action(() => tongjiBrowser.Navigate(url)));
        }

        #endregion
    }
}
