/*
 * Shows one notification. UpdateData binds the NotifyData, places the window at the right of the
 * work area with its bottom on TopFrom and, when AutoHide is set, restarts a five-second timer
 * that closes the window. On close the window removes itself from ControllerHolder only if its
 * Taskid entry still points to it. Clicking the text opens the main window's message panel.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;
using RenreVia.Common;
using RenreVia.Utils;
using ZenlaVia.Core.Model.Notice;

namespace RenreVia.UI.Win
{
    /// <summary>
    /// 桌面右下角的提示窗口；TopFrom 是窗口下边缘的位置，自动隐藏的窗口 5 秒后关闭
    /// </summary>
    public partial class NotificationWindow : BaseWindow
    {
        private DispatcherTimer hideTimer;

        public NotificationWindow()
        {
            InitializeComponent();
            hideTimer = new DispatcherTimer { Interval = TimeSpan.FromSeconds(5) };
            hideTimer.Tick += (sender, e) => Close();
            Loaded += (sender, e) => Place();
            Closed += NotificationWindow_Closed;
            textContent.MouseLeftButtonDown += (sender, e) =>
            {
                if (WindowCacheHelper.MainWindowInstance != null)
                    WindowCacheHelper.MainWindowInstance.ShowMessages();
            };
        }

        public string Taskid { get; set; }

        public double TopFrom { get; set; }

        public bool AutoHide { get; set; }

        public NotifyData Data { get; private set; }

        public void UpdateData(NotifyData data)
        {
            Data = data;
            DataContext = data;
            Place();
            // The timer is stopped before any restart, so each update gives an auto-hiding window
            // a full five seconds again.
            hideTimer.Stop();
            if (AutoHide)
            {
                hideTimer.Start();
            }
        }

        private void Place()
        {
            Left = SystemParameters.WorkArea.Right - Width - 10;
            // For example, TopFrom 1000 and Height 100 give Top 900, so the bottom edge sits on
            // TopFrom.
            Top = TopFrom - Height;
        }

        private void NotificationWindow_Closed(object sender, EventArgs e)
        {
            hideTimer.Stop();
            // The identity check stops an older window that closes from removing a newer window
            // registered under the same task id.
            if (ControllerHolder.FindByKey(Taskid) == this)
            {
                ControllerHolder.Remove(Taskid);
            }
        }

        private void textClose_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Marked handled so the press does not also start a drag in BaseWindow.
            e.Handled = true;
            Close();
        }
    }
}
