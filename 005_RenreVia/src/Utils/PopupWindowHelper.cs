/*
 * Keeps one shared BaseWindow reference and finds the nearest ancestor of a requested type by
 * climbing the WPF visual tree.
 */
using RenreVia.UI.Win;
using System.Windows;
using System.Windows.Media;

namespace RenreVia.Utils
{
    public class PopupWindowHelper
    {
        public enum PopupWindowEnum
        {
            UserList,
            UserAdd,
            Evening,
            AboutUs
        }

        /// <summary>
        /// 弹窗主窗口
        /// </summary>
        public static BaseWindow MainWindow
        {
            get; set;
        }

        public static BaseWindow PopupWindow(PopupWindowEnum popupWindowEnum, object data)
        {
            BaseWindow baseWindow = null;
            return baseWindow;
        }

        /// <summary>
        /// 获取指定父控件
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="i_dp"></param>
        /// <returns></returns>
        public static T FindParent<T>(DependencyObject i_dp) where T : DependencyObject
        {
            // The search starts at the parent, so the element passed in is never returned even if
            // it is a T. Reaching the root returns null.
            var i_pDp = VisualTreeHelper.GetParent(i_dp);
            if (i_pDp != null)
            {
                if (i_pDp is T)
                {
                    return (T)i_pDp;
                }
                // Example: for a Button in a Grid in a Window, FindParent<Window> sees the Grid,
                // recurses, and returns the Window. The recursion goes one call deeper per level
                // climbed.
                i_pDp = FindParent<T>(i_pDp);
                if ((i_pDp != null) && (i_pDp is T))
                {
                    return (T)i_pDp;
                }
            }
            return null;
        }
    }
}
