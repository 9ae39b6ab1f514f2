/*
 * Searches the WPF visual tree around an element through VisualTreeHelper. Downward searches go
 * depth-first: they check or uncheck CheckBoxes, collect every descendant of a generic element
 * type filtered by exact type or type name, or find the first descendant with a given Name. The
 * upward search finds the nearest ancestor with a given Name.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace RenreVia.Common {
	public class ControlManager {

		/// <summary>
		/// 设置复选按钮的选中状态
		/// </summary>
		public static void GetVisualChild(DependencyObject parent, bool selected) {
			int count = VisualTreeHelper.GetChildrenCount(parent);
			// The loop stops at the first direct CheckBox child, after recursing into the siblings
			// before it, so CheckBoxes in several branches can be set, while a CheckBox's own
			// descendants are never visited.
			for(int i = 0; i < count; i++) {
				DependencyObject obj = VisualTreeHelper.GetChild(parent, i);

				CheckBox child = obj as CheckBox;
				if(child == null) {
					// 没有匹配上，则递归查找子对象
					GetVisualChild(obj, selected);
				} else { // 找到复选按钮，设置选中状态并返回
					child.IsChecked = selected;
					return;
				}
			}
		}

		public static List<T> GetChildObjects<T>(DependencyObject obj, Type typename) where T : FrameworkElement {
			DependencyObject child = null;
			List<T> childList = new List<T>();

			for(int i = 0; i <= VisualTreeHelper.GetChildrenCount(obj) - 1; i++) {
				child = VisualTreeHelper.GetChild(obj, i);

				// Exact runtime type equality is required, so subclasses of typename are skipped,
				// but a matched element is still searched for nested matches.
				if(child is T && ((T)child).GetType() == typename) {
					childList.Add((T)child);
				}
				childList.AddRange(GetChildObjects<T>(child, typename));
			}
			return childList;
		}

		public static List<T> GetChildObjects<T>(DependencyObject obj, string name) where T : FrameworkElement {
			DependencyObject child = null;
			List<T> childList = new List<T>();

			for(int i = 0; i <= VisualTreeHelper.GetChildrenCount(obj) - 1; i++) {
				child = VisualTreeHelper.GetChild(obj, i);

				// An empty or null name collects every T; otherwise it must equal the full type
				// name from ToString, such as System.Windows.Controls.TextBox.
				if(child is T && (((T)child).GetType().ToString() == name || string.IsNullOrEmpty(name))) {
					childList.Add((T)child);
				}
				childList.AddRange(GetChildObjects<T>(child, name));
			}
			return childList;
		}

		public static T GetChildObject<T>(DependencyObject obj, string name) where T : FrameworkElement {
			DependencyObject child = null;
			T grandChild = null;

			for(int i = 0; i <= VisualTreeHelper.GetChildrenCount(obj) - 1; i++) {
				child = VisualTreeHelper.GetChild(obj, i);

				// The | operator binds tighter than &&, so the type test guards both name checks,
				// and an empty name returns the first T in depth-first order.
				if(child is T && ((T)child).Name == name | string.IsNullOrEmpty(name)) {
					return (T)child;
				} else {
					grandChild = GetChildObject<T>(child, name);
					if(grandChild != null)
						return grandChild;
				}
			}
			return null;
		}

		public static T GetParentObject<T>(DependencyObject obj, string name) where T : FrameworkElement {
			// Starting at the parent means obj itself never matches; null comes back once the root
			// is passed.
			DependencyObject parent = VisualTreeHelper.GetParent(obj);
			while(parent != null) {
				if(parent is T && ((T)parent).Name == name | string.IsNullOrEmpty(name)) {
					return (T)parent;
				}

				parent = VisualTreeHelper.GetParent(parent);
			}
			return null;
		}
	}
}
