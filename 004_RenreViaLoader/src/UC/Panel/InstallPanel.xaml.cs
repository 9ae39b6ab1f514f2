/*
 * Drives a WPF install and uninstall wizard whose steps are shown by switching grid visibility.
 * Installing is allowed only after the agreement box is ticked and the process check reports no
 * blocking process; that state lives in the shared flag AppData.IsReadyForInstall. The work runs
 * on two BackgroundWorkers that call InstallProcessService. Progress comes back through
 * EventBusService.OnClickMouse as event codes prefixed install_check_, install_process_ or
 * uninstall_process_, and is applied on the UI thread. A DispatcherTimer rotates promotional
 * images, and the AppData.IsCallbyUninstall flags switch the panel into an upgrade or
 * immediate-uninstall mode that exits when uninstalling ends.
 */
using RenreViaLoader.Core.Commons;
using ZenlaVia.Core.Log;
using RenreViaLoader.Core.Model;
using RenreViaLoader.Core.Service;
using RenreViaLoader.Core.Task;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Service;
using Newtonsoft.Json;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Management;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;

namespace RenreViaLoader.UC.Panel
{
    /// <summary>
    /// InstallPanel.xaml 的交互逻辑
    /// </summary>
    public partial class InstallPanel : BaseUserControl
    {
        /// <summary>
        /// One dialog instance is reused across clicks, so it keeps the last selected folder
        /// between openings.
        /// </summary>
        private System.Windows.Forms.FolderBrowserDialog openFolderDialog = new System.Windows.Forms.FolderBrowserDialog();
        BackgroundWorker backgroundWorkerInstallProcess;
        BackgroundWorker backgroundWorkerUninstallProcess;
        /// <summary>
        /// Replaced by the payload of every install or uninstall progress event; it stays null
        /// until the first such event, and until then the start-run click does nothing.
        /// </summary>
        public InstallPathEntity InstallPathEntityItem = null;
        DispatcherTimer adImgagesTimer;
        /// <summary>
        /// Read only when the timer is built in the constructor, so changing it later has no effect
        /// on the interval.
        /// </summary>
        int TIME_SPAN_SECONDS = 2;
        /// <summary>
        /// Grows by one on each tick and is never reset; taken modulo each grid's child count, it
        /// picks the visible image.
        /// </summary>
        int ImageIndex = 0;
        public InstallPanel()
        {
            InitializeComponent();

            //升级过程回调卸载
            //升级过程，强制先卸载
            if (AppData.IsCallbyUninstall)
            {
                // ChangeUI_Uninstall(0) falls to its default branch and shows panel A, the
                // not-yet-uninstalled state.
                gridUninstallStepA.Visibility = Visibility.Visible;
                ChangeUI_Uninstall(0);
            }
            else 
            {
                gridUninstallStepA.Visibility = Visibility.Collapsed;
            }

            backgroundWorkerInstallProcess = new BackgroundWorker();
            backgroundWorkerUninstallProcess = new BackgroundWorker();
            //用户协议勾选
            checkAgreement.Checked += checkAgreement_Checked;
            checkAgreement.Unchecked += checkAgreement_Unchecked;

            //图片，立即安装
            imgInstallNow.MouseLeftButtonDown += ImgInstallNow_MouseLeftButtonUp;
            //同意并安装
            btnInstallA.MouseLeftButtonDown += BtnInstallA_MouseLeftButtonUp;
            //图片，立即安装
            imgInstallNow2.MouseLeftButtonDown += ImgInstallNow2_MouseLeftButtonUp;

            //mouse事件
            EventBusService.Instance.OnClickMouse += Instance_OnClickMouse;
            //加载
            this.Loaded += InstallPanel_Loaded;
            // DoWork runs off the UI thread, so the handlers read controls through the dispatcher;
            // the completion handlers are empty because progress reaches the UI through the event
            // bus instead.
            backgroundWorkerInstallProcess.DoWork += backgroundWorkerInstallProcess_DoWork;
            backgroundWorkerInstallProcess.RunWorkerCompleted += backgroundWorkerInstallProcess_RunWorkerCompleted;

            backgroundWorkerUninstallProcess.DoWork += backgroundWorkerUninstallProcess_DoWork;
            backgroundWorkerUninstallProcess.RunWorkerCompleted += backgroundWorkerUninstallProcess_RunWorkerCompleted;

            // The timer ticks on the dispatcher thread and is started only in Loaded.
            adImgagesTimer = new DispatcherTimer();
            //在计时器上附加上事件"Tick"
            adImgagesTimer.Tick += adImgagesTimerCycle;
            //设置计时器的Interval属性，单位为秒
            adImgagesTimer.Interval = new System.TimeSpan(0, 0, 0, TIME_SPAN_SECONDS);
        }

        /// <summary>
        /// Shows exactly one child in each of the two image grids. For example, with 3 children and
        /// ImageIndex 4, 4 % 3 = 1, so child 1 is visible and the rest are collapsed. Grids with
        /// different child counts cycle independently, and a grid with no children skips its loop,
        /// so the modulo is never evaluated there.
        /// </summary>
        public void adImgagesTimerCycle(object sender, EventArgs e)
        {
            System.Windows.Application.Current.Dispatcher.Invoke(new Action(delegate
            {
                for (int i = 0; i < installXpanelBTopGrid.Children.Count; i++)
                {
                    if (ImageIndex % (installXpanelBTopGrid.Children.Count) == i)
                    {
                        installXpanelBTopGrid.Children[i].Visibility = Visibility.Visible;
                    }
                    else
                    {
                        installXpanelBTopGrid.Children[i].Visibility = Visibility.Collapsed;
                    }
                }

                for (int i = 0; i < unXpanelBTopGrid.Children.Count; i++)
                {
                    if (ImageIndex % (unXpanelBTopGrid.Children.Count) == i)
                    {
                        unXpanelBTopGrid.Children[i].Visibility = Visibility.Visible;
                    }
                    else
                    {
                        unXpanelBTopGrid.Children[i].Visibility = Visibility.Collapsed;
                    }
                }
            }));
            ImageIndex++;
        }

        /// <summary>
        /// 选择文件夹，安装路径
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnSelectInstallPath_Click(object sender, RoutedEventArgs e)
        {
            // Only when FileAccessHelper.CreateDirectory reports true for the typed path does that
            // path become the dialog's starting folder; otherwise the dialog opens on its previous
            // selection.
            if (FileAccessHelper.CreateDirectory(textSelectInstallPath.Text))
            {
                openFolderDialog.SelectedPath = textSelectInstallPath.Text;
            }
            // The selection must be longer than a bare drive root such as C:\ (3 characters); a
            // shorter pick or a cancel leaves both AppData.installPath and the box unchanged.
            if (openFolderDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK && openFolderDialog.SelectedPath.Length > 3)
            {
                var openFilePathSelect = openFolderDialog.SelectedPath;
                AppData.installPath = openFilePathSelect;
                textSelectInstallPath.Text = openFilePathSelect;
            }
        }

        /// <summary>
        /// Central sink for progress events. It uses Invoke, so the raising thread waits until the
        /// UI is updated. The three prefixes are handled independently, and codes matching none of
        /// them are ignored.
        /// </summary>
        private void Instance_OnClickMouse(string eventCode, object data, dynamic sender, EventArgs e)
        {

            System.Windows.Application.Current.Dispatcher.Invoke(new Action(delegate
            {
                if (eventCode.StartsWith("install_check_"))
                {
                    switch (eventCode)
                    {
                        // A new check clears both status labels back to white before any result
                        // arrives.
                        case "install_check_start":
                            checkProcess.Content = "";
                            checkProcess.Foreground = ResourceDefine.状态_白色;
                            checkProcess2.Content = "";
                            checkProcess2.Foreground = ResourceDefine.状态_白色;
                            break;
                        case "install_check_done":
                            // AppData.CheckProcessData holds the latest check result; when HasExe
                            // is true, its ErrorMsg is shown in red on both labels.
                            CheckProcessEntity cpe = AppData.CheckProcessData;
                            if (cpe.HasExe)
                            {
                                checkProcess.Content = cpe.ErrorMsg;
                                checkProcess.Foreground = ResourceDefine.状态_红色;
                                checkProcess2.Content = cpe.ErrorMsg;
                                checkProcess2.Foreground = ResourceDefine.状态_红色;
                            }
                            else
                            {
                                checkProcess.Content = string.Empty;
                                checkProcess.Foreground = ResourceDefine.状态_白色;
                                checkProcess2.Content = string.Empty;
                                checkProcess2.Foreground = ResourceDefine.状态_白色;
                            }
                            // Re-evaluating readiness here lets a finished check enable or disable
                            // the install buttons without the user touching the checkbox.
                            checkRefresh();
                            break;
                    }
                }

                if (eventCode.StartsWith("install_process_"))
                {
                    ModelData updateData = (ModelData)data;
                    // Keeps the payload's path entity for the later start-run click.
                    InstallPathEntityItem = updateData.InstallPathEntityItem;

                    string msg = "";
                    switch (eventCode)
                    {
                        case "install_process_start":
                            msg = "开始安装";
                            imgInstallProcessFinish.Visibility = Visibility.Collapsed;
                            installXpanelBTop.Visibility = Visibility.Visible;
                            break;
                        case "install_process_doing":
                            msg = "正在安装...";
                            imgInstallProcessFinish.Visibility = Visibility.Collapsed;
                            installXpanelBTop.Visibility = Visibility.Visible;
                            break;
                        case "install_process_done":
                            msg = "安装完成";
                            // Done and success set Percent to 100 on the payload itself, so the
                            // bar is drawn full even if the sender reported less.
                            updateData.Percent = 100;
                            imgInstallProcessFinish.Visibility = Visibility.Visible;
                            installXpanelBTop.Visibility = Visibility.Collapsed;
                            break;
                        case "install_process_success":
                            msg = "安装成功";
                            updateData.Percent = 100;
                            imgInstallProcessFinish.Visibility = Visibility.Visible;
                            installXpanelBTop.Visibility = Visibility.Collapsed;
                            break;
                        case "install_process_fail":
                            msg = "安装失败";
                            imgInstallProcessFinish.Visibility = Visibility.Collapsed;
                            installXpanelBTop.Visibility = Visibility.Visible;
                            break;
                    }

                    // Width scales with Percent: with processAll 400 wide and Percent 35, the bar
                    // becomes 400 * 35 / 100 = 140. An unrecognised install_process_ code leaves
                    // the message empty but still redraws the bar.
                    processPercent.Width = (double)processAll.Width * updateData.Percent / 100;
                    processPercentLabel.Content = updateData.Percent + "%";
                    processMsg.Content = msg;
                }
                if (eventCode.StartsWith("uninstall_process_"))
                {
                    ModelData updateData = (ModelData)data;
                    InstallPathEntityItem = updateData.InstallPathEntityItem;

                    string msg = "";
                    switch (eventCode)
                    {
                        case "uninstall_process_start":
                            msg = "开始卸载";
                            // Start and doing show panel B, done and success show panel C, and
                            // fail returns to panel A.
                            ChangeUI_Uninstall(1);
                            break;
                        case "uninstall_process_doing":
                            msg = "正在卸载...";
                            ChangeUI_Uninstall(1);
                            break;
                        case "uninstall_process_done":
                            ChangeUI_Uninstall(2);
                            msg = "卸载完成";
                            updateData.Percent = 100;
                            break;
                        case "uninstall_process_success":
                            ChangeUI_Uninstall(2);
                            msg = "卸载成功";
                            updateData.Percent = 100;
                            break;
                        case "uninstall_process_fail":
                            ChangeUI_Uninstall(0);
                            msg = "卸载失败";
                            break;
                    }

                    // The uninstall bar is also scaled by processAll's width, so both bars share
                    // the same full length.
                    unprocessPercent.Width = (double)processAll.Width * updateData.Percent / 100;
                    unprocessPercentLabel.Content = updateData.Percent + "%";
                    unprocessMsg.Content = msg;
                    // In immediate-uninstall mode, reaching done or success stops the check task
                    // and shuts the application down, with no final click needed.
                    if (AppData.IsCallbyUninstallNow &&
                        ("uninstall_process_success" == eventCode || "uninstall_process_done" == eventCode)
                        )
                    {
                        ExitApplication();
                    }
                }

            }));
        }

        /// <summary>
        /// Exactly one of the three uninstall panels is visible afterwards; any step other than 1
        /// or 2, including 0, shows panel A.
        /// </summary>
        private void ChangeUI_Uninstall(int step)
        {
            switch (step)
            {
                case 1: //卸载中
                    unXpanelA.Visibility = Visibility.Collapsed;
                    unXpanelB.Visibility = Visibility.Visible;
                    unXpanelC.Visibility = Visibility.Collapsed;
                    break;
                case 2: //已经卸载
                    unXpanelA.Visibility = Visibility.Collapsed;
                    unXpanelB.Visibility = Visibility.Collapsed;
                    unXpanelC.Visibility = Visibility.Visible;
                    break;
                default: //未卸载
                    unXpanelA.Visibility = Visibility.Visible;
                    unXpanelB.Visibility = Visibility.Collapsed;
                    unXpanelC.Visibility = Visibility.Collapsed;
                    break;
            }
        }

        private void InstallPanel_Loaded(object sender, RoutedEventArgs e)
        {
            // Starts the check task on each load; ExitApplication stops it again.
            InstallCheckTask.Instance.StartTask();
            // The folder box is pre-filled with the default path. The install worker reads this
            // box and records it in AppData.installPath.
            textSelectInstallPath.Text = WpfApplicationHelper.SystemInstallPath_ProgramFilesX86_RenreVia;
            // The wizard always starts again at step A when the panel loads.
            gridStepA.Visibility = Visibility.Visible;
            gridStepB.Visibility = Visibility.Collapsed;
            gridStepC.Visibility = Visibility.Collapsed;

            //动画播放
            adImgagesTimer.Start();

            if (AppData.IsCallbyUninstallNow)
            {
                // DoWork does nothing unless IsReadyForInstall is already true; if it is not,
                // checkRefresh starts the worker again once readiness is reached.
                backgroundWorkerUninstallProcess.RunWorkerAsync();
            }
        }
        /// <summary>
        /// 立即安装
        /// 启动安装线程
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ImgInstallNow_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // Order matters: the first uninstall runs, and only if HasInstallOne then reports
            // false does the second uninstall run and get checked. Only when both report false
            // does the panel move to step C and start the install worker. If either install
            // remains, the click changes nothing on screen.
            if (AppData.IsReadyForInstall)
            {
                InstallProcessService.Instance.BeforeInstall_UninstallOne();
                if (!InstallCheckService.Instance.HasInstallOne())
                {
                    InstallProcessService.Instance.BeforeInstall_UninstallTwo();
                    if (!InstallCheckService.Instance.HasInstallTwo())
                    {
                        gridStepA.Visibility = Visibility.Collapsed;
                        gridStepB.Visibility = Visibility.Collapsed;
                        gridStepC.Visibility = Visibility.Visible;
                        backgroundWorkerInstallProcess.RunWorkerAsync();
                    }
                }
            }
        }
        /// <summary>
        /// 立即安装2
        /// 启动安装线程
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ImgInstallNow2_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // Follows the same sequence as the first install image, for the copy of the button
            // placed on another step.
            if (AppData.IsReadyForInstall)
            {
                InstallProcessService.Instance.BeforeInstall_UninstallOne();
                if (!InstallCheckService.Instance.HasInstallOne())
                {
                    InstallProcessService.Instance.BeforeInstall_UninstallTwo();
                    if (!InstallCheckService.Instance.HasInstallTwo())
                    {
                        gridStepA.Visibility = Visibility.Collapsed;
                        gridStepB.Visibility = Visibility.Collapsed;
                        gridStepC.Visibility = Visibility.Visible;
                        backgroundWorkerInstallProcess.RunWorkerAsync();
                    }
                }
            }
        }
        /// <summary>
        /// 同意并安装，进入选择安装路径
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BtnInstallA_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // When ready, moves on to step B, where the install path is chosen; no install work
            // starts here.
            if (AppData.IsReadyForInstall)
            {
                gridStepA.Visibility = Visibility.Collapsed;
                gridStepB.Visibility = Visibility.Visible;
                gridStepC.Visibility = Visibility.Collapsed;
            }
        }
        /// <summary>
        /// 查看安装协议
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void licenseOne_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // Unlike the Down handler below, an exception from OpenUrl here is not caught.
            WebBrowserUtil.OpenUrl(AppData.AgreementLicenseUrl);
        }
        private void licenseOne_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                WebBrowserUtil.OpenUrl(AppData.AgreementLicenseUrl);
            }
            catch (Exception error)
            {
                // Only the stack trace is logged, not the exception message.
                LogService.Log(error.StackTrace);
            }
        }
        /// <summary>
        /// 勾选用户协议
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void checkAgreement_Checked(object sender, RoutedEventArgs e)
        {
            checkRefresh();
        }
        private void checkAgreement_Unchecked(object sender, RoutedEventArgs e)
        {
            checkRefresh();
        }
        private void checkRefresh()
        {
            // Readiness needs the box ticked, with a null IsChecked counting as unticked, and no
            // blocking process. Dimmed buttons stay clickable; their handlers check
            // AppData.IsReadyForInstall instead.
            if (checkAgreement.IsChecked.HasValue && checkAgreement.IsChecked.Value && !AppData.CheckProcessData.HasExe)
            {
                imgInstallNow.Opacity = 1;
                btnInstallA.Opacity = 1;
                imgInstallNow2.Opacity = 1;
                btnUninstallStart.Opacity = 1;
                AppData.IsReadyForInstall = true;
                // The IsBusy test keeps RunWorkerAsync from being called on a worker that is
                // already running, which BackgroundWorker rejects with an exception.
                if (AppData.IsCallbyUninstallNow && !backgroundWorkerUninstallProcess.IsBusy)
                {
                    backgroundWorkerUninstallProcess.RunWorkerAsync();
                }
            }
            else
            {
                imgInstallNow.Opacity = 0.3;
                btnInstallA.Opacity = 0.3;
                imgInstallNow2.Opacity = 0.3;
                btnUninstallStart.Opacity = 0.3;
                AppData.IsReadyForInstall = false;
            }
        }
        private void backgroundWorkerInstallProcess_DoWork(object sender, DoWorkEventArgs e)
        {
            // The source is the running application's own path. The target is read from the box
            // through the dispatcher because DoWork runs off the UI thread, and Invoke waits until
            // the read is done.
            string sourcePath = WpfApplicationHelper.ApplicationPath;
            string targetAppPath = "";
            System.Windows.Application.Current.Dispatcher.Invoke(new Action(delegate
            {
                targetAppPath = textSelectInstallPath.Text;
                AppData.installPath = targetAppPath;
            }));
            // Runs on the worker thread; its progress reaches the UI only through the
            // install_process_ events.
            InstallProcessService.Instance.InstallProcessStart(
                sourcePath, targetAppPath
                );
        }
        private void backgroundWorkerInstallProcess_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
        }
        private void backgroundWorkerUninstallProcess_DoWork(object sender, DoWorkEventArgs e)
        {
            // When not ready, the worker finishes without doing anything; in immediate-uninstall
            // mode, checkRefresh starts it again later.
            if (AppData.IsReadyForInstall)
            {
                InstallProcessService.Instance.UninstallProcessStart();
            }
        }
        private void backgroundWorkerUninstallProcess_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
        }

        /// <summary>
        /// 卸载，开始
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnUninstallStart_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // The IsBusy guard makes repeated clicks during an uninstall harmless.
            if (!backgroundWorkerUninstallProcess.IsBusy)
            {
                backgroundWorkerUninstallProcess.RunWorkerAsync();
            }
        }

        /// <summary>
        /// 卸载，下次再说
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnUninstallRemain_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Exits straight away instead of returning to the install steps.
            ExitApplication();
        }

        /// <summary>
        /// 卸载恭喜完成
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnUninstallFinish_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            ExitApplication();
        }

        /// <summary>
        /// 卸载完成，打开下载地址
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnUninstallDownload_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                Process.Start(AppData.XiazaiUrl);
            }
            catch (Exception error)
            {
                // Failures are logged by message only, and the panel stays open.
                LogService.Log(error.Message);
            }
        }

        private void installProcessStart_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Unlike the install images, this path neither checks readiness nor changes the step;
            // DoWork still takes the target from the path box.
            if (!backgroundWorkerInstallProcess.IsBusy)
            {
                backgroundWorkerInstallProcess.RunWorkerAsync();
            }
        }

        private void uninstallProcessStart_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Starts the uninstall worker directly; DoWork still does nothing unless
            // IsReadyForInstall is true.
            if (!backgroundWorkerUninstallProcess.IsBusy)
            {
                backgroundWorkerUninstallProcess.RunWorkerAsync();
            }
        }

        private void imgStartRun_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Needs a path entity from an earlier progress event and a non-null exe path;
            // otherwise nothing happens and the application stays open.
            if (InstallPathEntityItem != null)
            {
                string AppPath_Exe = InstallPathEntityItem.TargetPath_Application_RenreVia_Exe;
                if (AppPath_Exe != null)
                {
                    try
                    {
                        // The installed program is launched before the fonts are copied, so a copy
                        // failure does not stop the launch.
                        Process.Start(AppPath_Exe);
                        string startPath = "";

                        // With no install path recorded, the Fonts folder is taken from the
                        // default install path.
                        if (AppData.installPath == "" || AppData.installPath == null)
                        {
                            startPath = WpfApplicationHelper.SystemInstallPath_ProgramFilesX86_RenreVia + @"\Fonts\";
                        }
                        else
                        {
                            startPath = AppData.installPath + @"\Fonts\";
                        }

                        DirectoryInfo diFonts = new DirectoryInfo(startPath);
                        if (diFonts.Exists)
                        {
                            string defFontsPath = DriverUtil.PragramData_RenreVia_BimEngineDwg_CLI_Fonts;
                            DirectoryInfo defFontsInfo = new DirectoryInfo(defFontsPath);
                            if (!defFontsInfo.Exists)
                            {
                                defFontsInfo.Create();
                            }
                            // Only files at the top level of Fonts are copied; subfolders are not
                            // walked. For example, if Fonts\a.shx already exists in the shared
                            // folder, it is skipped and left as it is.
                            var files = Directory.GetFiles(startPath);
                            foreach (var item in files)
                            {
                                var _fullpath = defFontsPath + @"\" + Path.GetFileName(item);
                                if (File.Exists(_fullpath))
                                {
                                    continue;
                                }
                                File.Copy(item, _fullpath, true);
                            }
                        }
                    }
                    catch (Exception error)
                    {
                        LogService.Log(error.Message);
                    }
                    // Exit follows whether the launch and copy succeeded or were logged as
                    // failures.
                    ExitApplication();
                }


            }
        }

        /// <summary>
        /// 复制文件夹中的文件
        /// </summary>
        /// <param name="srcPath">要复制的文件夹</param>
        /// <param name="destPath">要复制到的位置</param>
        public static void CopyDirectory(string srcPath, string destPath)
        {
            // Copies each entry returned by GetFileSystemInfos to destPath plus a backslash plus
            // the entry name, overwriting existing files. destPath must already exist. The catch
            // rethrows unchanged, so callers see the original exception.
            try
            {
                DirectoryInfo dir = new DirectoryInfo(srcPath);
                FileSystemInfo[] fileinfo = dir.GetFileSystemInfos();
                foreach (FileSystemInfo i in fileinfo)
                {
                    File.Copy(i.FullName, destPath + "\\" + i.Name, true);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }




        /// <summary>
        /// 退出程序
        /// </summary>
        public void ExitApplication()
        {
            try
            {
                // The check task is stopped before Shutdown, which ends the application with exit
                // code -1; any exception is logged instead of propagating.
                InstallCheckTask.Instance.StopTask();
                System.Windows.Application.Current.Shutdown(-1);
            }
            catch (Exception error)
            {
                LogService.Log(error.Message);
            }
        }




    }
}
