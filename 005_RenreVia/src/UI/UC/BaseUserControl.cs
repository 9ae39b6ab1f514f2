/*
 * Gives derived controls a shared event channel and a set of bindable properties. Each setter
 * stores its value and raises PropertyChanged with the property's name, which lets XAML bindings
 * refresh. OnClickMouse carries a string event code and data, and derived controls raise it
 * through OnClickMouseInvoke. Status, ImageCode, KeyCode and Selected are virtual and their
 * backing fields are protected, so subclasses can hook a setter and read the state directly, as
 * the buttons do when they swap images.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using RenreVia.UI.Win;

namespace RenreVia.UI.UC
{
    /// <summary>
    /// 所有自定义控件的基类：点击事件、状态、图片编码、选中状态、可通知的文字和状态图片
    /// </summary>
    public class BaseUserControl : UserControl, INotifyPropertyChanged
    {
        //定义委托事件
        public delegate void OnClickMouseDelegate(string eventCode, object data, object sender, EventArgs e);

        //定义事件
        public event OnClickMouseDelegate OnClickMouse;

        public event PropertyChangedEventHandler PropertyChanged;

        protected string status;
        protected string imageCode;
        protected string keyCode;
        protected bool selected;
        private string labelText;
        private string labelText2;
        private ImageSource statusImage;
        private ImageSource statusImage2;
        private ImageSource statusImage3;

        /// <summary>
        /// 是否有监听者
        /// </summary>
        public bool HasOnClickMouse
        {
            // True once any handler has been added.
            get { return OnClickMouse != null; }
        }

        /// <summary>
        /// 触发事件
        /// </summary>
        public void OnClickMouseInvoke(string eventCode, object data, object sender, EventArgs e)
        {
            // With no handler attached, the call does nothing and the data is dropped.
            if (OnClickMouse != null)
            {
                OnClickMouse(eventCode, data, sender, e);
            }
        }

        protected void invokePropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                // Raised synchronously on whichever thread sets the property.
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// None of the setters compare old and new values, so PropertyChanged fires even when the
        /// same value is set again.
        /// </summary>
        public virtual string Status
        {
            get { return status; }
            set { status = value; invokePropertyChanged("Status"); }
        }

        public virtual string ImageCode
        {
            get { return imageCode; }
            set { imageCode = value; invokePropertyChanged("ImageCode"); }
        }

        public virtual string KeyCode
        {
            get { return keyCode; }
            set { keyCode = value; invokePropertyChanged("KeyCode"); }
        }

        public virtual bool Selected
        {
            get { return selected; }
            set { selected = value; invokePropertyChanged("Selected"); }
        }

        public string LabelText
        {
            get { return labelText; }
            set { labelText = value; invokePropertyChanged("LabelText"); }
        }

        public string LabelText2
        {
            get { return labelText2; }
            set { labelText2 = value; invokePropertyChanged("LabelText2"); }
        }

        public ImageSource StatusImage
        {
            get { return statusImage; }
            set { statusImage = value; invokePropertyChanged("StatusImage"); }
        }

        public ImageSource StatusImage2
        {
            get { return statusImage2; }
            set { statusImage2 = value; invokePropertyChanged("StatusImage2"); }
        }

        public ImageSource StatusImage3
        {
            get { return statusImage3; }
            set { statusImage3 = value; invokePropertyChanged("StatusImage3"); }
        }

        /// <summary>
        /// 控件所在的窗口
        /// </summary>
        public BaseWindow BelongWindow
        {
            // Null while the control isn't in a window yet, or when its window isn't a BaseWindow.
            get { return Window.GetWindow(this) as BaseWindow; }
        }

        /// <summary>
        /// 普通的鼠标样式：手形光标，经过时不透明
        /// </summary>
        public void AttachEventsNormal(FrameworkElement element)
        {
            // Each call attaches a new pair of MouseEnter and MouseLeave handlers that capture
            // element: opacity rests at 0.8 and goes to 1 on hover. Calling it twice on one
            // element attaches two pairs.
            element.Cursor = Cursors.Hand;
            element.Opacity = 0.8;
            element.MouseEnter += (sender, e) => element.Opacity = 1;
            element.MouseLeave += (sender, e) => element.Opacity = 0.8;
        }
    }
}
