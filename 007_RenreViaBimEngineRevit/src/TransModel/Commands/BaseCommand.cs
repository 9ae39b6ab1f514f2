/*
 * Base class for the ribbon commands. ExecuteInit captures the active document, view and
 * selection; CheckAll runs CheckLogin and then requires a view. CheckLogin rereads the cached
 * login through LoadCache, shows the login window when there is none, and otherwise verifies the
 * stored credentials with the platform chosen by AppData.ApiKind. LoadCache refreshes both the
 * static AppData and this instance's AppConfigInfo on every call, and ShowMessageBox logs each
 * message before showing it, in English or Chinese per the language setting.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using RenreVia.BimEngine.Revit.Config;
using RenreVia.BimEngine.Revit.Core.Api;
using RenreVia.BimEngine.Revit.Core.Common;
using RenreVia.BimEngine.Revit.Core.Model;
using RenreVia.BimEngine.Revit.Helpers;
using RenreVia.BimEngine.Revit.Helpers.Languages;
using RenreVia.BimEngine.Revit.UI.AppForms.LoginForms;
using ZenlaVia.Core.Log;
using ResultEntity = ZenlaVia.Core.Model.ResultEntity;
using ZenlaVia.Core.Utils;
using System;
using System.Collections.Generic;
using System.IO;

namespace RenreVia.BimEngine.Revit.TransModel.Commands
{
    /// <summary>
    /// 外部命令基类：日志、初始化、登录检查、读取桌面端缓存
    /// </summary>
    public abstract class BaseCommand
    {
        /// <summary>
        /// 当前文档
        /// </summary>
        public UIDocument UIDocument { get; set; }

        /// <summary>
        /// 当前视图
        /// </summary>
        public View View { get; set; }

        /// <summary>
        /// 选中的构件
        /// </summary>
        public ICollection<ElementId> ElementIds { get; set; }

        /// <summary>
        /// 配置（当前登录用户）
        /// </summary>
        public AppConfig AppConfigInfo { get; set; } = new AppConfig();

        /// <summary>
        /// 日志与桌面端同在 RenreVia 的 Log 目录
        /// </summary>
        public static void InitLogPath()
        {
            // CreateDirectory does nothing when the folder already exists, so this can run on
            // every command.
            Directory.CreateDirectory(LogService.LogPath);
        }

        /// <summary>
        /// 初始化：取当前文档、视图和选中构件
        /// </summary>
        public void ExecuteInit(ExternalCommandData commandData)
        {
            UIDocument = commandData.Application.ActiveUIDocument;
            // With no active document View becomes null, which CheckAll then rejects, and
            // ElementIds falls back to an empty list.
            View = UIDocument?.ActiveView;
            ElementIds = UIDocument?.Selection?.GetElementIds() ?? new List<ElementId>();
        }

        /// <summary>
        /// 检查登录，且有打开的视图
        /// </summary>
        public bool CheckAll()
        {
            // Login is checked before the view, so a user who is not logged in sees the login step
            // first.
            if (!CheckLogin(null, null, true))
            {
                return false;
            }
            if (View == null)
            {
                ShowMessageBox(MultiLanguage.GetDefaultLanguage().Equals("English") ? "Please open a model view first" : "请先打开模型视图");
                return false;
            }
            return true;
        }

        /// <summary>
        /// 检查登录：没有缓存的登录信息时打开登录窗口；有则向平台验证
        /// </summary>
        public bool CheckLogin(string propertyName, object dataGridViewExInput, bool isFromRibbonPanel)
        {
            // The cache is reread on each check, so a login saved since the last command is picked
            // up.
            LoadCache();
            RenreViaEntity bdip = AppConfigInfo.Bdip;
            if (bdip == null || string.IsNullOrEmpty(bdip.loginid))
            {
                using (LoginForm loginForm = new LoginForm())
                {
                    // The dialog's result is not checked; success is decided by rereading the
                    // cache afterwards.
                    loginForm.ShowDialog();
                }
                LoadCache();
                // On this path the new login is not verified with the server; a login id in the
                // cache is enough.
                return AppConfigInfo.Bdip != null && !string.IsNullOrEmpty(AppConfigInfo.Bdip.loginid);
            }

            string version = Properties.Settings.Default.AppVersion;
            // IsApiKind2Cloud reflects the ApiKind that LoadCache has just set.
            ResultEntity result = AppData.IsApiKind2Cloud
                ? CloudBdipApi.Login(bdip.loginid, bdip.password, AppData.ClientNo, Environment.OSVersion.ToString(), Environment.MachineName, version)
                : TornetixApi.Login(bdip.loginid, bdip.password, AppData.ClientNo, Environment.OSVersion.ToString(), Environment.MachineName, version);
            if (!result.ReadIsOk())
            {
                // message is preferred and msg is the fallback; if both are null only the prefix
                // is shown.
                string msg = result.message ?? result.msg;
                ShowMessageBox((MultiLanguage.GetDefaultLanguage().Equals("English") ? "Login failed: " : "登录失败：") + msg);
                return false;
            }
            return true;
        }

        /// <summary>
        /// 读取桌面端缓存的登录信息（用户与服务器地址）、客户端编号和代理设置
        /// </summary>
        public void LoadCache()
        {
            RenreViaEntity entity = JsonHelper.Deserialize<RenreViaEntity>(InstallHelper.RegistryReadLoginInfo());
            AppData.Init(entity);
            // ClientNo is set after Init because Init does not touch it.
            AppData.ClientNo = InstallHelper.RegistryReadClientNo();
            // The proxy settings go into the core library's AppData, a separate class from this
            // plugin's AppData.
            ZenlaVia.Core.Commons.AppData.ProxySetInfo = InstallHelper.LoadProxySet();
            // The same entity is held by AppData.RenreViaEntityInfo and by this instance's
            // configuration.
            AppConfigInfo.Bdip = entity;
        }

        public void ShowMessageBox(string message)
        {
            LogService.LogDay(message);
            // The message is logged first; the dialog is modal and blocks until OK is pressed.
            System.Windows.Forms.MessageBox.Show(message, "RenreVia", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
        }
    }
}
