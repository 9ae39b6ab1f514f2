/*
 * Base for the borderless windows. The constructor removes the frame, allows only minimizing and
 * centers the window. A left press anywhere drags the window unless it lands on an element with a
 * hand cursor.
 */
using System.Windows;
using System.Windows.Input;

namespace RenreVia.UI.Win
{
    /// <summary>
    /// 无边框窗口的基类：按住左键拖动窗口，最小化，关闭前是否询问
    /// </summary>
    public class BaseWindow : Window
    {
        public BaseWindow()
        {
            WindowStyle = WindowStyle.None;
            ResizeMode = ResizeMode.CanMinimize;
            WindowStartupLocation = WindowStartupLocation.CenterScreen;
            MouseLeftButtonDown += BaseWindow_MouseLeftButtonDown;
        }

        /// <summary>
        /// 关闭前是否询问
        /// </summary>
        public bool AskBeforeClose { get; set; }

        private void BaseWindow_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // 点在可点击的元素（手形光标）上时不拖动
            for (DependencyObject d = e.OriginalSource as DependencyObject; d != null && d != this; d = d is System.Windows.Media.Visual ? System.Windows.Media.VisualTreeHelper.GetParent(d) : LogicalTreeHelper.GetParent(d))
            {
                if (d is FrameworkElement && ((FrameworkElement)d).Cursor == Cursors.Hand)
                    return;
            }
            // Dragging starts only for a normal, visible window whose button is still down.
            if (e.ButtonState == MouseButtonState.Pressed && WindowState == WindowState.Normal && IsVisible)
            {
                try
                {
                    // An InvalidOperationException from DragMove is swallowed, so that press just
                    // does nothing.
                    DragMove();
                }
                catch (System.InvalidOperationException)
                {
                }
            }
        }

        public void MinWindow(object sender, MouseButtonEventArgs e)
        {
            WindowState = WindowState.Minimized;
        }
    }
}
