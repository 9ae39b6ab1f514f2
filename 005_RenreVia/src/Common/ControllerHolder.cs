/*
 * Keeps a static registry of notification windows keyed by task id, so repeated Show calls for one
 * task reuse and refresh the same window. New windows are stacked upward from the bottom of the
 * work area, avoiding positions already held by registered windows. The dictionary is created
 * lazily on first access.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Notice;
using RenreVia.UI.Win;

namespace RenreVia.Common {
	/// <summary>
	/// 	控制器地址存储
	/// </summary>
	public class ControllerHolder {
		public static Dictionary<string, NotificationWindow> _dialogs;
		public static Dictionary<string, NotificationWindow> Dialogs {
			get {
				if(_dialogs == null) {
					_dialogs = new Dictionary<string, NotificationWindow>();
				}
				return _dialogs;
			}
			set {
				_dialogs = value;
			}
		}

		public static NotificationWindow Remove(string key) {
			NotificationWindow dialog = null;
			if(!string.IsNullOrEmpty(key) && Dialogs.ContainsKey(key)) {
				dialog = Dialogs[key];
				Dialogs.Remove(key);
			}
			return dialog;
		}

		public static void Add(string key, NotificationWindow dialog) {
			// Null or empty keys are ignored, so windows shown without a task id are never
			// registered, never reused and not seen by GetTopFrom.
			if(!string.IsNullOrEmpty(key)) {
				if(Dialogs.ContainsKey(key)) {
					Dialogs[key] = dialog;
				} else {
					Dialogs.Add(key, dialog);
				}
			}
		}

		public static NotificationWindow FindByKey(string key) {
			return string.IsNullOrEmpty(key) ? null : Dialogs.ContainsKey(key) ? Dialogs[key] : null;
		}

		public static NotificationWindow Show(string title, string message, bool autoHide) {
			return Show(null, title, message, 0, autoHide);
		}

		public static NotificationWindow Show(string taskid, string title, string message, double uplodPercent, bool autoHide) {
			NotifyData data = new NotifyData {
				Title = title,
				Content = message,
				UploadPercent = uplodPercent,
			};
			NotificationWindow dialog = FindByKey(taskid);
			if(dialog == null) {
				dialog = new NotificationWindow();
				Add(taskid, dialog);
			}
			dialog.Taskid = taskid;
			// For a reused window, its own current slot counts as taken here, so it moves to
			// another slot.
			dialog.TopFrom = GetTopFrom();
			dialog.AutoHide = autoHide;
			dialog.Show();
			dialog.UpdateData(data);
			dialog.Activate();
			return dialog;
		}

		public static double GetTopFrom() {
			// Starts 10 above the work-area bottom and moves up by 76 per taken slot: a bottom of
			// 1040 gives 1030, or 954 if 1030 is in use; reaching 0 or less falls back to the
			// bottom slot.
			double topFrom = SystemParameters.WorkArea.Bottom - 10;
			var IsSetted = Dialogs.Values.Any(o => o.TopFrom == topFrom);
			while(IsSetted) {
				topFrom -= (72 + 4);
				IsSetted = Dialogs.Values.Any(o => o.TopFrom == topFrom);
			}
			if(topFrom <= 0) topFrom = SystemParameters.WorkArea.Bottom - 10;
			return topFrom;
		}
	}
}
