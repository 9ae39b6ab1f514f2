/*
 * Code-behind for a top bar showing the app name, AppData.MyInfo, and three status lights for
 * model upload, model download and offline model viewing. A DispatcherTimer, started when the
 * control loads, polls each service's Running flag every second on the UI thread. It sets the
 * matching StatusImage and tooltips, then checks the cached login info. Clicking a light toggles
 * its task, while the avatar, user name and logout pass event codes to OnClickMouseInvoke.
 * BindData must be called to fill the label and data context.
 */
using RenreVia.Common;
using RenreVia.UI.UC.Button;
using RenreVia.UI.Win;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Notice;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Task;
using ZenlaVia.Core.Utils;
using System;
using System.IO;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;

namespace RenreVia.UI.UC.Bar {
	/// <summary>
	/// Topbar.xaml 的交互逻辑
	/// </summary>
	public partial class Topbar : BaseUserControl {
		private DispatcherTimer updateStatusTimer;
		private Thread backgroundTask;
		public Topbar() {
			InitializeComponent();
			string bdipCode = AppData.BdipCode.ToString();
			logoImage.Source = ResourceDefine.YD图标_进入平台;
			logoImage.Width = 32;
			logoImage.Height = 32;
			// Visibility is copied once here and not kept in sync afterwards.
			labelToolbar.Visibility = this.Visibility;
			userImage.Source = ResourceDefine.用户头像;
            // Avatar and user name share one handler, as do each light's label and image below, so
            // either part can be clicked.
            logout.MouseLeftButtonDown += new MouseButtonEventHandler(Logout_MouseLeftButtonDown);
            userImage.MouseLeftButtonDown += new MouseButtonEventHandler(UserImage_MouseLeftButtonDown);
            userName.MouseLeftButtonDown += new MouseButtonEventHandler(UserImage_MouseLeftButtonDown);

			this.uploadLightLabel.MouseLeftButtonDown += new MouseButtonEventHandler(UploadLightImage_MouseLeftButtonDown);
			this.uploadLightImage.MouseLeftButtonDown += new MouseButtonEventHandler(UploadLightImage_MouseLeftButtonDown);

			this.downloadLightLabel.MouseLeftButtonDown += new MouseButtonEventHandler(DownloadLightImage_MouseLeftButtonDown);
			this.downloadLightImage.MouseLeftButtonDown += new MouseButtonEventHandler(DownloadLightImage_MouseLeftButtonDown);

			this.webLocalServerLightLabel.MouseLeftButtonDown += new MouseButtonEventHandler(webLocalServerLightImage_MouseLeftButtonDown);
			this.webLocalServerLightImage.MouseLeftButtonDown += new MouseButtonEventHandler(webLocalServerLightImage_MouseLeftButtonDown);

			// Ticks run on the dispatcher thread, so the handler can touch controls directly;
			// nothing happens until StartTimer runs on Loaded.
			updateStatusTimer = new DispatcherTimer();
			updateStatusTimer.Interval = new TimeSpan(0, 0, 1);
			updateStatusTimer.Tick += new EventHandler(UpdateStatusTimer_Tick);
			this.Loaded += new RoutedEventHandler(Topbar_Loaded);
		}

		private void Topbar_Loaded(object sender, RoutedEventArgs e) {
			StartTimer();
		}

		public void StartTimer() {
			// The IsEnabled guard makes repeated calls, such as from a second Loaded event,
			// no-ops.
			if(!updateStatusTimer.IsEnabled) {
				updateStatusTimer.IsEnabled = true;
				updateStatusTimer.Start();
			}
		}
		public void StopTimer() {
			if(updateStatusTimer.IsEnabled) {
				updateStatusTimer.IsEnabled = false;
				updateStatusTimer.Stop();
			}
		}

		private void UpdateStatusTimer_Tick(object sender, EventArgs e) {
			// Each light is green when its service reports Running and red otherwise, and the
			// label and image get the same tooltip.
			if (ModelFileUploadService.Instance.Running) {
				this.StatusImage = ResourceDefine.图标_灯_绿;
				this.uploadLightLabel.ToolTip = "模型上传服务：运行中";
				this.uploadLightImage.ToolTip = "模型上传服务：运行中";
			} else {
				this.StatusImage = ResourceDefine.图标_灯_红;
				this.uploadLightLabel.ToolTip = "模型上传服务：已停止";
				this.uploadLightImage.ToolTip = "模型上传服务：已停止";
			}

			if(ProjecModelService.Instance.Running) {
				this.StatusImage2 = ResourceDefine.图标_灯_绿;
				this.downloadLightLabel.ToolTip = "模型下载服务：运行中";
				this.downloadLightImage.ToolTip = "模型下载服务：运行中";
			} else {
				this.StatusImage2 = ResourceDefine.图标_灯_红;
				this.downloadLightLabel.ToolTip = "模型下载服务：已停止";
				this.downloadLightImage.ToolTip = "模型下载服务：已停止";
			}

			if(NginxService.Instance.Running) {
				this.StatusImage3 = ResourceDefine.图标_灯_绿;
				this.webLocalServerLightLabel.ToolTip = "模型离线浏览服务：运行中";
				this.webLocalServerLightImage.ToolTip = "模型离线浏览服务：运行中";
			} else {
				this.StatusImage3 = ResourceDefine.图标_灯_红;
				this.webLocalServerLightLabel.ToolTip = "模型离线浏览服务：已停止";
				this.webLocalServerLightImage.ToolTip = "模型离线浏览服务：已停止";
			}

			// Called on every tick, so the login cache file is re-read once a second.
			RunTask();
		}

		public void RunTask() {
			string loginFileName = Path.Combine(DriverUtil.PragramData_RenreVia, "Cache", "LoginInfo.cache");
			var jsonStrContent = FileAccessHelper.ReaderTxtFile(loginFileName);
			// Null, empty and the JSON empty string "" all count as no cached login, and only then
			// is login info saved: AppData.jsonStrLogin is preferred, and AppData.renreViaEntity
			// is serialized when that is also empty or "".
			if(jsonStrContent == "\"\"" || jsonStrContent==null || jsonStrContent == "") {
				string jsonStrLogin = "";
				if(AppData.jsonStrLogin == null || AppData.jsonStrLogin == "" || AppData.jsonStrLogin == "\"\"") {
					jsonStrLogin = JsonHelper.Serialize(AppData.renreViaEntity);
					InstallService.Instance.RegistrySaveLoginInfo(jsonStrLogin);
				} else {
					InstallService.Instance.RegistrySaveLoginInfo(AppData.jsonStrLogin);
				}
			}
		}

		private void UploadLightImage_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
			UploadTask.Instance.ToggleTask();
		}

		private void DownloadLightImage_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
			DownloadTask.Instance.ToggleTask();
		}

		private void webLocalServerLightImage_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
			BackgroundTask.Instance.ToggleTask();
		}

		private void UploadTask_Instance_OnClickMouse(string eventCode, object data, object sender, EventArgs e) {
			// Event code back_service_status_on means green and any other code means red; only the
			// image tooltip is updated, not the label's.
			if("back_service_status_on" == eventCode) {
				this.StatusImage = ResourceDefine.图标_灯_绿;
				this.uploadLightImage.ToolTip = "模型上传服务：运行中";
			} else {
				this.StatusImage = ResourceDefine.图标_灯_红;
				this.uploadLightImage.ToolTip = "模型上传服务：已停止";
			}
		}

		private void DownloadTask_Instance_OnClickMouse(string eventCode, object data, object sender, EventArgs e) {
			// Same code-to-colour mapping as the upload handler, applied to the download light.
			if("back_service_status_on" == eventCode) {
				this.StatusImage2 = ResourceDefine.图标_灯_绿;
				this.downloadLightImage.ToolTip = "模型下载服务：运行中";
			} else {
				this.StatusImage2 = ResourceDefine.图标_灯_红;
				this.downloadLightImage.ToolTip = "模型下载服务：已停止";
			}
		}

		private void BackgroundTask_Instance_OnClickMouse(string eventCode, object data, object sender, EventArgs e) {
			// Same mapping again, applied to the offline-viewing light.
			if("back_service_status_on" == eventCode) {
				this.StatusImage3 = ResourceDefine.图标_灯_绿;
				this.webLocalServerLightImage.ToolTip = "模型离线浏览服务：运行中";
			} else {
				this.StatusImage3 = ResourceDefine.图标_灯_红;
				this.webLocalServerLightImage.ToolTip = "模型离线浏览服务：已停止";
			}
		}


		/// <summary>
		/// 左键单击头像
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void UserImage_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
			OnClickMouseInvoke("menu_click_selected", "userinfo", sender, e);
		}
		/// <summary>
		/// 绑定数据
		/// </summary>
		public void BindData() {
			// Values are read from AppData at call time, so this must be called again after
			// AppData.MyInfo is replaced.
			this.LabelText = AppData.AppName;
			this.DataContext = AppData.MyInfo;
		}


		private void Logout_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
			OnClickMouseInvoke("left_mouse_click_logout", null, sender, e);
		}
	}
}
