/*
 * Extension methods that switch a window into a borderless, topmost, maximized state covering its
 * monitor, and back again. GoFullscreen records the window's state, style, topmost flag, resize
 * mode and bounds in static fields before changing them, and ExitFullscreen writes them back, so
 * the two must be called in that order on the same window. The saved values and _fullWindow hold
 * one window at a time. IsFullscreen is true only for the window GoFullscreen last handled, and a
 * second window's GoFullscreen overwrites what the first one saved.
 */
using System;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Interop;

namespace RenreVia.Utils
{
    public static class WindowHelper
    {
        /// <summary>
        /// 初始化状态
        /// </summary>
        /// <param name="window"></param>
        public static void InitDefaultValue(this Window window)
        {
            _windowState = window.WindowState;
            _windowStyle = window.WindowStyle;
            _windowTopMost = window.Topmost;
            _windowResizeMode = window.ResizeMode;
            _windowRect.X = window.Left;
            _windowRect.Y = window.Top;
            _windowRect.Width = window.Width;
            _windowRect.Height = window.Height;
        }

        /// <summary>
        /// 全屏
        /// </summary>
        /// <param name="window"></param>
        public static void GoFullscreen(this Window window)
        {
            //判断是否全屏
            if (IsFullscreen(window))
                return;

            //记录窗口状态
            _windowState = window.WindowState;
            _windowStyle = window.WindowStyle;
            _windowTopMost = window.Topmost;
            _windowResizeMode = window.ResizeMode;
            _windowRect.X = window.Left;
            _windowRect.Y = window.Top;
            _windowRect.Width = window.Width;
            _windowRect.Height = window.Height;

            //全屏开始
            window.WindowState = WindowState.Normal;
            // The border is removed while the window is Normal and maximizing comes last, so the
            // maximized bounds are taken with no title bar or frame.
            window.WindowStyle = WindowStyle.None;
            window.ResizeMode = ResizeMode.NoResize;
            window.Topmost = true;
            var myHwnd = new WindowInteropHelper(window).Handle;

            // Screen.FromHandle picks the monitor that holds the window, so full screen fills that
            // monitor, not necessarily the primary one.
            var screen = Screen.FromHandle(myHwnd);

            // Screen.Bounds includes the taskbar area, unlike WorkingArea, so this cap lets the
            // maximized window cover it.
            window.MaxWidth = screen.Bounds.Width;
            window.MaxHeight = screen.Bounds.Height;
            window.WindowState = WindowState.Maximized;

            // Topmost is kept only while the window is active. Deactivation clears it so other
            // windows can come to the front, and activation sets it again.
            window.Activated += new EventHandler(window_Activated);
            window.Deactivated += new EventHandler(window_Deactivated);
            _fullWindow = window;
        }

        private static void window_Deactivated(object sender, EventArgs e)
        {
            var window = sender as Window;
            window.Topmost = false;
        }

        private static void window_Activated(object sender, EventArgs e)
        {
            var window = sender as Window;
            window.Topmost = true;
        }

        /// <summary>
        /// 退出全屏
        /// </summary>
        /// <param name="window"></param>
        public static void ExitFullscreen(this Window window)
        {
            // Passes only for the window made full screen by GoFullscreen.
            if (!IsFullscreen(window))
                return;

            //还原窗口状态
            window.Topmost = _windowTopMost;
            window.WindowStyle = _windowStyle;
            // ResizeMode is CanResize while bounds and state are restored, then the saved mode
            // replaces it.
            window.ResizeMode = ResizeMode.CanResize;


            // A Width or Height that was never set holds NaN, which fails these comparisons, so
            // the bounds are then left unchanged.
            if (_windowRect.Width > 0 && _windowRect.Height > 0)
            {
                window.Left = _windowRect.Left;
                window.Width = _windowRect.Width;
                window.Top = _windowRect.Top;
                window.Height = _windowRect.Height;
            }

            window.WindowState = _windowState;
            window.ResizeMode = _windowResizeMode;


            //退出全屏
            window.Activated -= new EventHandler(window_Activated);
            // A new delegate for the same static method compares equal to the one added, so these
            // two lines remove the handlers GoFullscreen attached.
            window.Deactivated -= new EventHandler(window_Deactivated);
            // Whatever state was restored above, the window ends in Normal here.
            window.WindowState = WindowState.Normal;
            // Clearing the reference makes IsFullscreen false again, so a repeated ExitFullscreen
            // returns early.
            _fullWindow = null;
        }

        /// <summary>
        /// 是否全屏
        /// </summary>
        /// <param name="window"></param>
        /// <returns></returns>
        public static bool IsFullscreen(this Window window)
        {
            if (window == null)
                throw new ArgumentNullException("window");
            // Only the window made full screen here counts, not any maximized window.
            return _fullWindow == window;
        }

        private static Window _fullWindow;
        /// <summary>
        /// Minimized is only a starting value. ExitFullscreen returns early until GoFullscreen has
        /// set _fullWindow, and GoFullscreen overwrites this field first.
        /// </summary>
        private static WindowState _windowState = WindowState.Minimized;
        private static WindowStyle _windowStyle;
        private static bool _windowTopMost;
        private static ResizeMode _windowResizeMode;
        /// <summary>
        /// Rect is a struct held in a field, so its X, Y, Width and Height are assigned in place.
        /// </summary>
        private static Rect _windowRect;
    }
}
