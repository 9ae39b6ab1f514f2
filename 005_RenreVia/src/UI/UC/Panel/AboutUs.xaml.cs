/*
 * Drives the About panel. It shows application and connection details taken from AppData, keeps a
 * start-at-login checkbox in step with the registry, and opens links and the model folder when
 * clicked. It also runs a three-step change-path flow: step 1 shows the current path, step 2 lets
 * the user pick a drive, and step 3 shows progress. Submitting a path saves it through
 * InstallService and starts MoveModelTask. move_model_ events arriving on the event bus are then
 * drawn in step 3, and on success or finish the data is rebound and the view returns to step 1.
 * Button texts are set for zh-CN or en-US both on load and whenever a language change is
 * announced.
 */
using RenreVia.Properties;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model.Conf;
using ZenlaVia.Core.Model.Dwg;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Task;
using ZenlaVia.Core.Utils;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace RenreVia.UI.UC.Panel
{
    /// <summary>
    /// AboutUs.xaml 的交互逻辑
    /// </summary>
    public partial class AboutUs : BaseUserControl
    {
        public AboutUs()
        {
            InitializeComponent();

            // The language service and the event bus are singletons, so each subscription made
            // here ties this control to their lifetime.
            LanguageService.Instance.OnClickMouse += Instance_OnClickMouse;
            versionDownloadPath.MouseLeftButtonDown += VersionDownloadPath_MouseLeftButtonDown;
            webSite.MouseLeftButtonDown += WebSite_MouseLeftButtonDown;
            bdipServiceUrl.MouseLeftButtonDown += BdipServiceUrl_MouseLeftButtonDown;
            EventBusService.Instance.OnClickMouse += EventBusServiceInstance_OnClickMouse;

            // Loaded rebuilds the drive list and the start-up checkbox each time the control is
            // loaded.
            this.Loaded += AboutUs_Loaded1;
        }

        /// <summary>
        /// An indeterminate checkbox (IsChecked null) counts as unchecked, because only true sets
        /// the flag.
        /// </summary>
        private void AboutStartUp_Checked(object sender, RoutedEventArgs e)
        {
            string ApplicationRunPath = WpfApplicationHelper.ApplicationRunPath;

            CheckBox objCheckBox = (CheckBox)sender;
            if (objCheckBox.IsChecked == true)
            {
                AppData.RememberStartUp = true;
            }
            else
            {
                AppData.RememberStartUp = false;
            }

            // Writes the start-up registry entry straight away, so ticking the box takes effect
            // without any separate save.
            RegistryKeyUtil.SelfRunning(AppData.RememberStartUp, "", ApplicationRunPath);
        }

        private void EventBusServiceInstance_OnClickMouse(string eventCode, object data, object sender, System.EventArgs e)
        {
            // Invoke runs the body on the UI thread and blocks the raising thread until it is
            // done, since controls may only be touched from the UI thread.
            System.Windows.Application.Current.Dispatcher.Invoke(new System.Action((() =>
            {
                // Other bus events are ignored. data is cast to ModelData without a check, so
                // every move_model_ publisher must send one.
                if (!eventCode.StartsWith("move_model_")) return;
                ModelData modelData = (ModelData)data;
                ShowMoveModelProgress(eventCode, true, modelData);

            })));
        }

        /// <summary>
        /// Every move event switches to step 3, picks a message for the current language and a bar
        /// colour, then sizes the bar from Percent. For example, a box 300 wide with Percent 40
        /// gives a bar 120 wide.
        /// </summary>
        private void ShowMoveModelProgress(string eventCode, bool showOrHide, ModelData modelData)
        {
            if (!eventCode.StartsWith("move_model_")) return;

            changePathStep1.Visibility = Visibility.Hidden;
            changePathStep2.Visibility = Visibility.Hidden;
            changePathStep3.Visibility = Visibility.Visible;

            // Stays null when the language is neither zh-CN nor en-US, and the label then keeps
            // its previous text.
            string mgrogress = null;
            switch (eventCode)
            {
                case "move_model_start":
                    if (App.Language.Equals("zh-CN")) { mgrogress = "开始迁移模型文件..."; }
                    if (App.Language.Equals("en-US")) { mgrogress = "Start model files moving..."; }
                    maskProcess.Background = ResourceDefine.状态_绿色;
                    break;
                case "move_model_doing":
                    if (App.Language.Equals("zh-CN")) { mgrogress = "模型文件迁移中..." + modelData.Percent + "%"; }
                    if (App.Language.Equals("en-US")) { mgrogress = "Model files moving..." + modelData.Percent + "%"; }
                    maskProcess.Background = ResourceDefine.状态_绿色;
                    break;
                case "move_model_deleting":
                    if (App.Language.Equals("zh-CN")) { mgrogress = "旧路径清理中..." + modelData.Percent + "%"; }
                    if (App.Language.Equals("en-US")) { mgrogress = "Olde Model files cleaning..." + modelData.Percent + "%"; }
                    maskProcess.Background = ResourceDefine.状态_绿色;
                    break;
                case "move_model_success":
                    if (App.Language.Equals("zh-CN")) { mgrogress = "模型文件迁移成功"; }
                    if (App.Language.Equals("en-US")) { mgrogress = "Model files moving successful."; }

                    // 刷新本对象数据
                    LoadDataContext();
                    // Rebinding and rebuilding the drive list makes the new model path show, and
                    // removes the new install path from the choices when it matches exactly.
                    AboutUs_Loaded1();

                    changePathStep1.Visibility = Visibility.Visible;
                    changePathStep2.Visibility = Visibility.Hidden;
                    changePathStep3.Visibility = Visibility.Hidden;
                    // Success shows its box before the bar colour is set, whereas finish sets the
                    // colour first. In both cases the view is already back on step 1.
                    MessageBox.Show(mgrogress, "", MessageBoxButton.YesNo, MessageBoxImage.Asterisk);
                    maskProcess.Background = ResourceDefine.状态_绿色;
                    break;
                case "move_model_finish":
                    if (App.Language.Equals("zh-CN")) { mgrogress = "模型文件迁移完成"; }
                    if (App.Language.Equals("en-US")) { mgrogress = "Model files moving finished."; }

                    maskProcess.Background = ResourceDefine.状态_绿色;

                    // 刷新本对象数据
                    LoadDataContext();
                    AboutUs_Loaded1();

                    changePathStep1.Visibility = Visibility.Visible;
                    changePathStep2.Visibility = Visibility.Hidden;
                    changePathStep3.Visibility = Visibility.Hidden;
                    MessageBox.Show(mgrogress, "", MessageBoxButton.YesNo, MessageBoxImage.Asterisk);
                    break;
                case "move_model_fail":
                    if (App.Language.Equals("zh-CN")) { mgrogress = "模型文件迁移失败"; }
                    if (App.Language.Equals("en-US")) { mgrogress = "Model files moving failed."; }

                    // Failure turns the bar red and stays on step 3 with no refresh, so the user
                    // sees the error in place.
                    maskProcess.Background = ResourceDefine.状态_红色;
                    break;
            }

            if (mgrogress != null)
                maskGridProgress.Content = mgrogress;

            // 进度条
            maskProcess.Width = maskBox.ActualWidth * modelData.Percent / 100;
        }

        /// <summary>
        /// The parameters are optional so the method can be called directly as well as from Loaded.
        /// It offers "RenreVia" under each ready drive, for example "D:\RenreVia". The current
        /// install path is excluded only when the string is exactly equal.
        /// </summary>
        private void AboutUs_Loaded1(object sender = null, RoutedEventArgs e = null)
        {
            // 填充目标路径选择框
            List<ProxySetEntity> proxySetEntities = new List<ProxySetEntity>();
            // The drive names end in a separator, so appending the folder name needs no extra
            // backslash.
            List<System.IO.DriveInfo> driveInfos = DriverUtil.GetReadyDriver();

            string currInstallPath = InstallService.Instance.RegistryReadInstallPath();
            foreach (System.IO.DriveInfo driver in driveInfos)
            {
                string currKind1 = driver.Name + "RenreVia";
                // The comparison is ordinal and case-sensitive, so a path differing only in case
                // or a trailing separator is still listed.
                if (currKind1 != currInstallPath)
                {
                    proxySetEntities.Add(new ProxySetEntity()
                    {
                        Kind = currKind1,
                        Name = currKind1
                    });
                }
            }
            // Assigning a fresh list replaces the old items, so any earlier selection is lost
            // after a refresh.
            cbPath.ItemsSource = proxySetEntities;

            string ApplicationRunPath = WpfApplicationHelper.ApplicationRunPath;

            if (AppData.RememberStartUp)
            {
                aboutStartUp.IsChecked = true;
            }
            else
            {
                aboutStartUp.IsChecked = false;
            }

            // Re-applies the stored start-up setting to the registry on every load, so the
            // registry is brought back in line with AppData.
            RegistryKeyUtil.SelfRunning(AppData.RememberStartUp, "", ApplicationRunPath);

            // 按钮名称 - 文案
            if (App.Language.Equals("zh-CN"))
            {
                localModelPath.ToolTip = "打开文件夹";

                btnChangePath.LabelText = "修改路径";
                btnChangePathSubmit.LabelText = "确定";
                btnChangePathCancel.LabelText = "取消";
            }

            if (App.Language.Equals("en-US"))
            {
                localModelPath.ToolTip = "Open a folder";

                btnChangePath.LabelText = "Change path";
                btnChangePathSubmit.LabelText = "OK";
                btnChangePathCancel.LabelText = "Cancel";
            }
        }

        /// <summary>
        /// Called from BindData rather than from the Loaded event. It refreshes the remote version
        /// data first, so the colour check below reads current values.
        /// </summary>
        public void AboutUs_Loaded()
        {
            // 远端升级文件信息检查
            AppData.RefreshOnlineEntity();

            // 新版本时文案提示变红
            if (AppData.IsLocalVersionEntityNew)
            {
                versionDownloadPath.Foreground = ResourceDefine.状态_红色X;
                versionDownloadTitle.Foreground = ResourceDefine.状态_红色X;
            }
            else
            {
                // A new brush is built on each call instead of reusing a shared resource.
                versionDownloadPath.Foreground = (Brush)new SolidColorBrush((Color)System.Windows.Media.ColorConverter.ConvertFromString("#333"));
                versionDownloadTitle.Foreground = (Brush)new SolidColorBrush((Color)System.Windows.Media.ColorConverter.ConvertFromString("#333"));
            }
        }

        private void BdipServiceUrl_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // The label text becomes the process file name, so the label must hold something the
            // system can open. A null Content would throw at ToString.
            string url = bdipServiceUrl.Content.ToString();
            System.Diagnostics.Process p = new System.Diagnostics.Process();
            p.StartInfo.FileName = url; p.Start();
        }

        private void WebSite_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            string downloadUrl = webSite.Content.ToString();
            System.Diagnostics.Process process = new System.Diagnostics.Process();
            process.StartInfo.FileName = downloadUrl; process.Start();
        }

        private void VersionDownloadPath_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            string downloadUrl = versionDownloadPath.Content.ToString();
            System.Diagnostics.Process process = new System.Diagnostics.Process();
            process.StartInfo.FileName = downloadUrl; process.Start();
        }

        private void Instance_OnClickMouse(string eventCode, object data, object sender, System.EventArgs e)
        {
            // 切换语言时，同步修改文案
            if ("command_change_lang" == eventCode)
            {
                // 按钮名称 - 文案
                if (data.Equals("zh-CN"))
                {
                    localModelPath.ToolTip = "打开文件夹";

                    btnChangePath.LabelText = "修改路径";
                    btnChangePathSubmit.LabelText = "确定";
                    btnChangePathCancel.LabelText = "取消";
                }

                if (data.Equals("en-US"))
                {
                    localModelPath.ToolTip = "Open a folder";

                    btnChangePath.LabelText = "Change path";
                    btnChangePathSubmit.LabelText = "OK";
                    btnChangePathCancel.LabelText = "Cancel";
                }
            }
        }

        /// <summary>
        /// The clean parameter is not read.
        /// </summary>
        public void BindData(bool clean = false)
        {
            // The DataContext is set before the version check, so the labels show data even if the
            // remote refresh is slow.
            LoadDataContext();
            // 本地文件链接事件绑定
            localModelPath.MouseLeftButtonDown -= LocalModelPath_MouseLeftButtonDown;
            localModelPath.MouseLeftButtonDown += LocalModelPath_MouseLeftButtonDown;

            AboutUs_Loaded();
        }

        public void LoadDataContext()
        {
            // An anonymous object gives a one-time snapshot, so later changes to AppData reach the
            // view only when this method is called again. The server URL shown is the cloud one
            // when IsApiKind2Cloud is true.
            this.DataContext = new
            {
                AppCopyRight = AppData.AppCopyRight,
                AppVersion = "V" + Settings.Default.AppVersion,
                AppName = AppData.AppName,
                BdipId = AppData.BdipCode + " - " + AppData.BdipName,
                BdipServerUrl = (AppData.IsApiKind2Cloud ? AppData.BdipCloudServerUrl : AppData.BdipServerUrl),
                LocalModelPath = AppData.LocalModelFullPath,
                LocalServerPort = AppData.LocalServerPort,
                ProxyServerClientNo = AppData.ClientNo,
            };
        }

        /// <summary>
        /// 跳转到本地文件夹
        /// </summary>
        private void LocalModelPath_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Opens whatever path the label shows. An empty label does nothing, but a null Content
            // would throw at ToString.
            string openPath = localModelPath.Content.ToString();
            if (!string.IsNullOrEmpty(openPath))
            {
                System.Diagnostics.Process.Start(openPath);
            }
        }

        /// <summary>
        /// Step 2 is where the target drive is chosen from cbPath.
        /// </summary>
        private void btnChangePath_MouseUp(object sender, MouseButtonEventArgs e)
        {
            // 切换到交互1
            changePathStep1.Visibility = Visibility.Hidden;
            changePathStep2.Visibility = Visibility.Visible;
            changePathStep3.Visibility = Visibility.Hidden;
        }

        /// <summary>
        /// Backs out of step 2 without touching the registry or the move task.
        /// </summary>
        private void btnChangePathCancel_MouseUp(object sender, MouseButtonEventArgs e)
        {
            // 切换到交互0
            changePathStep1.Visibility = Visibility.Visible;
            changePathStep2.Visibility = Visibility.Hidden;
            changePathStep3.Visibility = Visibility.Hidden;
        }

        private void btnChangePathSubmit_MouseUp(object sender, MouseButtonEventArgs e)
        {
            // The index check prevents ToString from being called on a null SelectedValue when
            // nothing is picked.
            string changePath = cbPath.SelectedIndex == -1 ? null : cbPath.SelectedValue.ToString();
            if (string.IsNullOrEmpty(changePath))
            {
                if (App.Language.Equals("zh-CN"))
                {
                    _ = MessageBox.Show("请先从下拉框中选择目标路径", "选择路径", MessageBoxButton.YesNo, MessageBoxImage.Asterisk);
                }
                if (App.Language.Equals("en-US"))
                {
                    _ = MessageBox.Show("First select the target path from the drop-down box.", "Selection path", MessageBoxButton.YesNo, MessageBoxImage.Asterisk);
                }
                // The prompt's result is ignored, and the user stays on step 2.
                return;
            }

            // Both strings stay empty for languages other than zh-CN and en-US, so the
            // confirmation shows blank text.
            string msg = "";
            string title = "";

            if (App.Language.Equals("zh-CN"))
            {
                msg = "确定要修改路径吗？";
                title = "修改路径";
            }

            if (App.Language.Equals("en-US"))
            {
                msg = "Are you sure you want to change the path?";
                title = "Change path";
            }

            if (MessageBox.Show(msg, title, MessageBoxButton.YesNo, MessageBoxImage.Asterisk) == MessageBoxResult.Yes)
            {
                // 存储注册表
                changePathStep1.Visibility = Visibility.Hidden;
                changePathStep2.Visibility = Visibility.Hidden;
                changePathStep3.Visibility = Visibility.Visible;

                InstallService.Instance.RegistrySaveInstallPathNew(changePath);
                MoveModelTask.Instance.StartTask();
            }
        }

        /// <summary>
        /// Cancels a running move after confirmation, saving an empty new path and stopping the
        /// task, then returns to step 1.
        /// </summary>
        private void btnChangePathCancelX_MouseUp(object sender, MouseButtonEventArgs e)
        {
            string msg = "";
            string title = "";

            if (App.Language.Equals("zh-CN"))
            {
                msg = "确定要取消吗？";
                title = "修改路径";
            }

            if (App.Language.Equals("en-US"))
            {
                msg = "Are you sure you want to cancel it?";
                title = "Change path";
            }

            if (MessageBox.Show(msg, title, MessageBoxButton.YesNo, MessageBoxImage.Asterisk) == MessageBoxResult.Yes)
            {
                // 存储注册表
                changePathStep1.Visibility = Visibility.Visible;
                changePathStep2.Visibility = Visibility.Hidden;
                changePathStep3.Visibility = Visibility.Hidden;

                InstallService.Instance.RegistrySaveInstallPathNew("");
                MoveModelTask.Instance.StopTask();
            }
        }
    }
}
