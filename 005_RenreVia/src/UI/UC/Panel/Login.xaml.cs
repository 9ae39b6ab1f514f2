/*
 * Runs the login panel. BindData rebuilds the platform list from the loaded configuration and
 * shows the current platform with its remembered account. Picking an item goes through
 * SelectServer, which writes the platform into AppData. DoLogin checks the inputs, calls one of
 * two login APIs and, on success, stores the user and writes the login cache before raising
 * login_success. The button, the Enter key and AutoLogin all end in DoLogin, and all state is
 * shared through the static AppData.
 */
using System;
using System.Windows;
using System.Windows.Input;
using RenreVia.UI.UC.Item;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Model.Conf;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Utils;

namespace RenreVia.UI.UC.Panel
{
    /// <summary>
    /// 登录面板：选择平台（服务器）、账号、密码、登录；登录成功后发出 login_success
    /// </summary>
    public partial class Login : BaseUserControl
    {
        public Login()
        {
            InitializeComponent();
            logoImage.Source = ResourceDefine.D登录Logo;
            switchBdip.ImageCode = ConstantDefine.登录图标_status_平台;
            // The switch only shows or hides the list; the platform actually changes when an item
            // raises item_click_selected.
            switchBdip.MouseLeftButtonDown += (sender, e) => ToggleServerList();
            btnLogin.MouseLeftButtonDown += BtnLogin_MouseLeftButtonDown;
            // Both boxes are read when the key is pressed, so Enter sends the same values as a
            // button click; other keys do nothing.
            inputPassword.KeyDown += (sender, e) => { if (e.Key == Key.Enter) DoLogin(inputLoginid.TextValue, inputPassword.TextValue); };
        }

        /// <summary>
        /// 载入平台列表，选中当前平台，填入记住的账号
        /// </summary>
        public void BindData(bool clean = false)
        {
            textError.Text = string.Empty;
            checkRememberMe.IsChecked = AppData.RememberMe;
            // The list is cleared before it is rebuilt, so calling BindData again, for example
            // after logout, does not duplicate items.
            serverList.Children.Clear();
            ConfigurationEntity configuration = ConfigurationService.Instance.LoadConfiguration(true);
            if (configuration != null && configuration.Items != null)
            {
                foreach (ConfigurationItemEntity item in configuration.Items.Values)
                {
                    ServerItem serverItem = new ServerItem { configurationItem = item, LabelText = item.BdipName, Height = 36 };
                    // Only the item whose code equals AppData.BdipCode starts selected; with an
                    // empty code no item is selected here.
                    serverItem.Selected = item.BdipCode == AppData.BdipCode;
                    serverItem.OnClickMouse += ServerItem_OnClickMouse;
                    serverList.Children.Add(serverItem);
                }
            }
            // With no platform chosen yet, the first item is clicked in code so it takes the same
            // path as a user's choice; with a platform already set, or an empty list, only the
            // display is refreshed.
            if (string.IsNullOrEmpty(AppData.BdipCode) && serverList.Children.Count > 0)
            {
                ((ServerItem)serverList.Children[0]).Click();
            }
            else
            {
                ShowServer();
            }
        }

        public void ToggleServerList()
        {
            serverListBox.Visibility = serverListBox.Visibility == Visibility.Visible ? Visibility.Collapsed : Visibility.Visible;
        }

        private void ServerItem_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            // Other event codes from an item are ignored; a selection also closes the dropdown.
            if ("item_click_selected" == eventCode)
            {
                SelectServer(data as ConfigurationItemEntity);
                serverListBox.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// 切换平台：读取该平台的配置明细（本地没有则从服务器取）放入 AppData
        /// </summary>
        public void SelectServer(ConfigurationItemEntity item)
        {
            if (item == null)
                return;
            // The loaded detail is preferred; when it is null the list entry itself is used, so
            // AppData still switches platform.
            ConfigurationItemEntity detail = ConfigurationService.Instance.LoadConfigurationItem(item.BdipCode, true) ?? item;
            AppData.InitByConfigurationItem(detail);
            foreach (ServerItem serverItem in serverList.Children)
            {
                // Flags are recomputed from AppData after the switch, so the old item is
                // deselected and the new one selected.
                serverItem.Selected = serverItem.BdipCode == AppData.BdipCode;
            }
            ShowServer();
        }

        /// <summary>
        /// 显示当前平台和该平台记住的账号
        /// </summary>
        private void ShowServer()
        {
            switchBdip.LabelText = AppData.BdipName;
            // Without a platform code no stored user is looked up and both boxes are cleared.
            UserDto user = string.IsNullOrEmpty(AppData.BdipCode) ? null : ConfigurationService.Instance.LoadUser(AppData.BdipCode);
            inputLoginid.TextValue = user == null ? string.Empty : user.loginid;
            inputPassword.TextValue = user == null ? string.Empty : user.password;
        }

        private void BtnLogin_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            DoLogin(inputLoginid.TextValue, inputPassword.TextValue);
        }

        /// <summary>
        /// 由 RenreVia:// 协议或本地桥传来的账号登录
        /// </summary>
        public void AutoLogin(string bdipCode, string loginid, string password)
        {
            // The switch is skipped when no code is given or the code already matches; a code that
            // matches no item leaves the current platform in place for the login.
            if (!string.IsNullOrEmpty(bdipCode) && bdipCode != AppData.BdipCode)
            {
                foreach (ServerItem serverItem in serverList.Children)
                {
                    if (serverItem.BdipCode == bdipCode)
                        SelectServer(serverItem.configurationItem);
                }
            }
            inputLoginid.TextValue = loginid;
            inputPassword.TextValue = password;
            DoLogin(loginid, password);
        }

        /// <summary>
        /// 登录：按接口类型调用云平台或 BDIP 服务器，用户信息放入 AppData.MyInfo，保存账号和插件使用的登录缓存
        /// </summary>
        public void DoLogin(string loginid, string password)
        {
            bool isEn = App.Language.Equals("en-US");
            // Both boxes are flagged or unflagged before any early return, so empty fields are
            // marked even when the platform check fails first.
            inputLoginid.HasError(string.IsNullOrEmpty(loginid));
            inputPassword.HasError(string.IsNullOrEmpty(password));
            if (string.IsNullOrEmpty(AppData.BdipCode))
            {
                textError.Text = isEn ? "Please select a platform" : "请先选择平台";
                return;
            }
            if (string.IsNullOrEmpty(loginid) || string.IsNullOrEmpty(password))
            {
                textError.Text = isEn ? "Please enter the account and password" : "请输入账号和密码";
                return;
            }
            // RememberMe is taken from the checkbox only after the input checks pass, so a
            // rejected attempt leaves it unchanged.
            AppData.RememberMe = checkRememberMe.IsChecked == true;
            string version = AppData.AppVersion;
            // IsApiKind2Cloud picks the cloud or the server API; both get the account, password,
            // client number, OS string, machine name and app version.
            ResultEntity result = AppData.IsApiKind2Cloud
                ? CloudBdipApi.Login(loginid, password, AppData.ClientNo, Environment.OSVersion.ToString(), Environment.MachineName, version)
                : BdipApi.Login(loginid, password, AppData.ClientNo, Environment.OSVersion.ToString(), Environment.MachineName, version);
            // A null result, a result that ReadIsOk rejects, or data that deserializes to null all
            // count as failure.
            UserDto user = result != null && result.ReadIsOk() ? JsonHelper.Deserialize<UserDto>(result.data) : null;
            if (user == null)
            {
                // The server text comes from message, falling back to msg; for example, msg "wrong
                // password" gives "Login failed: wrong password", and with neither only "Login
                // failed" is shown.
                string message = result == null ? null : (result.message ?? result.msg);
                textError.Text = (isEn ? "Login failed" : "登录失败") + (string.IsNullOrEmpty(message) ? "" : ": " + message);
                inputPassword.HasError(true);
                return;
            }
            // The user is completed with the typed account, password and platform before
            // StoreUser, so ShowServer can later refill both boxes for this platform.
            user.loginid = loginid;
            user.password = password;
            user.bdipCode = AppData.BdipCode;
            AppData.MyInfo = user;
            AppData.UserLoginid = loginid;
            AppData.UserPassword = password;
            ConfigurationService.Instance.StoreUser(AppData.BdipCode, user);

            // 登录缓存：Revit、Navisworks 插件从这里读取当前登录信息
            AppData.renreViaEntity = new RenreViaEntity
            {
                id = user.id,
                ApiKind = AppData.ApiKind,
                lastname = user.lastname,
                loginid = loginid,
                password = password,
                BdipCode = AppData.BdipCode,
                LocalModelFullPath = AppData.LocalModelFullPath,
                BdipServerUrl = AppData.BdipServerUrl,
                BdipModelServerUrl = AppData.BdipModelServerUrl,
                BdipCloudServerUrl = AppData.BdipCloudServerUrl,
                RememberMe = AppData.RememberMe ? "1" : "0",
                RememberStartUp = AppData.RememberStartUp ? "1" : "0",
            };
            // The cache object is kept in two AppData fields and as JSON, which is passed to
            // RegistrySaveLoginInfo; Logout clears all three and passes an empty string.
            AppData.RenreViaEntityInfo = AppData.renreViaEntity;
            AppData.jsonStrLogin = JsonHelper.Serialize(AppData.renreViaEntity);
            InstallService.Instance.RegistrySaveLoginInfo(AppData.jsonStrLogin);

            textError.Text = string.Empty;
            // MainWindow handles login_success by switching to the main view.
            OnClickMouseInvoke("login_success", user, this, null);
        }
    }
}
