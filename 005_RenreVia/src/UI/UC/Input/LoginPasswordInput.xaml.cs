/*
 * Builds the password field of the login form around a password box, with a placeholder label, a
 * lock icon, an error icon and a clear button. The clear button swaps to a hover icon under the
 * pointer and empties the password on click. Its tooltip is chosen from App.Language when the
 * control loads and again whenever LanguageService reports a "command_change_lang" event. Pointer
 * moves pull focus into the box or back to the control, and focus and password events drive the
 * label. TextValue reads and writes the box's Password, so callers never touch the box directly.
 */
using ZenlaVia.Core;
using ZenlaVia.Core.Service;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace RenreVia.UI.UC.Input
{
    /// <summary>
    /// LoginPasswordInput.xaml 的交互逻辑
    /// </summary>
    public partial class LoginPasswordInput : BaseUserControl
    {
        public LoginPasswordInput()
        {
            InitializeComponent();
            this.textValue.MouseEnter += TextValue_MouseEnter;
            this.textValue.MouseLeave += TextValue_MouseLeave;
            this.imageStatus.Source = ResourceDefine.图标_错误;
            this.imageCleanPassword.Source = ResourceDefine.图标_清除;

            this.imageCleanPassword.MouseEnter += ImageCleanPassword_MouseEnter;
            this.imageCleanPassword.MouseLeave += ImageCleanPassword_MouseLeave;
            this.imageCleanPassword.MouseLeftButtonDown += ImageCleanPassword_MouseLeftButtonDown;
            this.imagePassword.Source = ResourceDefine.M密码;
            this.Loaded += LoginPasswordInput_Loaded;
            // The handler is attached to the service's single Instance, so a language switch
            // raised through it after construction also updates this control's tooltip.
            LanguageService.Instance.OnClickMouse += Instance_OnClickMouse;
        }

        private void Instance_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            // Only the "command_change_lang" code is handled, and only the "zh-CN" and "en-US"
            // values change the tooltip; any other language leaves the previous text in place.
            if ("command_change_lang" == eventCode)
            {
                if (data.Equals("zh-CN"))
                {
                    this.imageCleanPassword.ToolTip = "清除密码";
                }



                if (data.Equals("en-US"))
                {
                   this.imageCleanPassword.ToolTip = "Clear the password";
                }
            }

           

        }

        private void LoginPasswordInput_Loaded(object sender, RoutedEventArgs e)
        {
            // Covers the language already in effect before loading, because the subscription only
            // sees switches raised after it was made.
            if (App.Language.Equals("zh-CN"))
            {
                this.imageCleanPassword.ToolTip = "清除密码";
            }



            if (App.Language.Equals("en-US"))
            {
                this.imageCleanPassword.ToolTip = "Clear the password";
            }
        }

        private void ImageCleanPassword_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Setting TextValue writes the box's Password. Focus then moves onto the clear icon,
            // out of the password box.
            this.TextValue = string.Empty;
            this.imageCleanPassword.Focus();
        }

        private void ImageCleanPassword_MouseLeave(object sender, MouseEventArgs e)
        {
            // Restores the normal icon that the MouseEnter handler replaced with the hover one.
            this.imageCleanPassword.Source = ResourceDefine.图标_清除;
        }

        private void ImageCleanPassword_MouseEnter(object sender, MouseEventArgs e)
        {
            this.imageCleanPassword.Source = ResourceDefine.图标_清除_hover;
        }



        private void TextValue_LostFocus(object sender, RoutedEventArgs e)
        {
            ShowOrHideLabel();
        }

        private void TextValue_GotFocus(object sender, RoutedEventArgs e)
        {
            this.textLabel.Visibility = Visibility.Hidden;
        }

        private void TextValue_PasswordChanged(object sender, RoutedEventArgs e)
        {
            ShowOrHideLabel();
        }

        private void TextValue_MouseEnter(object sender, MouseEventArgs e)
        {
            this.textValue.Focus();
        }

        private void TextValue_MouseLeave(object sender, MouseEventArgs e)
        {
            // Focus goes back to the control when the pointer leaves the box, so the box can lose
            // focus without a click elsewhere.
            this.Focus();
        }

        private void TextLabel_MouseEnter(object sender, MouseEventArgs e)
        {
            this.textValue.Focus();
            ShowOrHideLabel();
        }

        private void TextValue_TextChanged(object sender, TextChangedEventArgs e)
        {
            ShowOrHideLabel();
        }

        private void ShowOrHideLabel()
        {
        }

        private void LoginInput_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (!textValue.IsFocused) textValue.Focus();
        }

        public string TextValue
        {
            get
            {
                // Password is not a dependency property on PasswordBox, so this wrapper is how
                // callers get and set the value.
                return textValue.Password;
            }

            set
            {
                textValue.Password = value;
            }
        }

        public override string ImageCode
        {
            get
            {
                return base.ImageCode;
            }
            set
            {
                // Same mapping as the plain login input: "f1", "f2" or "f3" pick a status image,
                // any other code keeps the current one, and the code is stored in the base either
                // way.
                if ("f1" == value)
                {
                    StatusImage = ResourceDefine.D登录平台;
                }
                else
                if ("f2" == value)
                {
                    StatusImage = ResourceDefine.D登录id;
                }
                else
                if ("f3" == value)
                {
                    StatusImage = ResourceDefine.D登录password;
                }
                base.ImageCode = value;
            }
        }

        private void TextValue_FocusableChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (string.IsNullOrEmpty(textValue.Password))
            {
                this.textLabel.Visibility = Visibility.Visible;
            }
            else
            {
                this.textLabel.Visibility = Visibility.Hidden;
            }
        }

        private void TextLabel_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.textLabel.Visibility = Visibility.Hidden;
        }

        public void HasError(bool error)
        {
            imageStatus.Visibility = error ? Visibility.Visible : Visibility.Collapsed;
        }

        public void ClearPass()
        {
            // Same effect on the password as the clear button, but without moving focus to the
            // clear icon.
            TextValue = string.Empty;
        }


    }



}
