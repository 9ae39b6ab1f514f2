/*
 * Wraps a text box with a placeholder label, an account icon and an error icon into an input field
 * for the login form. Hovering over the label or the box pulls keyboard focus into the box, and
 * leaving the box hands focus back to the control, so focus and text events can decide whether the
 * label shows. The ImageCode setter turns a short code into a status image before storing the code
 * in the base, and HasError only toggles the error icon.
 */
using ZenlaVia.Core;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace RenreVia.UI.UC.Input
{
    /// <summary>
    /// LoginInput.xaml 的交互逻辑
    /// </summary>
    public partial class LoginInput : BaseUserControl
    {
        public LoginInput()
        {
            InitializeComponent();

            this.textLabel.MouseEnter += TextLabel_MouseEnter;
            this.textValue.MouseEnter += TextValue_MouseEnter;
            this.textValue.MouseLeave += TextValue_MouseLeave;

            // The error icon source is set once here; HasError later changes only its visibility.
            this.imageStatus.Source = ResourceDefine.图标_错误;
            this.imageUserid.Source = ResourceDefine.M账号;


        }

        private void TextValue_MouseLeave(object sender, MouseEventArgs e)
        {
            // Moving the pointer off the box asks for focus on the control itself, so focus leaves
            // the text box whenever the control is able to take it.
            this.Focus();
        }

        private void TextValue_LostFocus(object sender, RoutedEventArgs e)
        {
            ShowOrHideLabel();
        }

        private void TextValue_GotFocus(object sender, RoutedEventArgs e)
        {
            this.textLabel.Visibility = Visibility.Hidden;
        }

        private void TextValue_MouseEnter(object sender, MouseEventArgs e)
        {
            this.textValue.Focus();
        }

        private void TextLabel_MouseEnter(object sender, MouseEventArgs e)
        {
            this.textValue.Focus();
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
            // Clicking anywhere on the control, not only on the box, puts the caret in the box;
            // the check avoids a redundant Focus call.
            if (!textValue.IsFocused) textValue.Focus();
        }

        public string TextValue
        {
            get
            {
                return textValue.Text;
            }

            set
            {
                textValue.Text = value;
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
                // Only "f1", "f2" and "f3" pick an image; any other value, null included, keeps
                // the current StatusImage but is still passed on to the base.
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
            // Hidden rather than Collapsed keeps the label's layout space, so the field does not
            // change size when the placeholder appears or disappears.
            if (string.IsNullOrEmpty(textValue.Text))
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
            // Collapsed, unlike Hidden, gives the icon's space back to the layout when there is no
            // error.
            imageStatus.Visibility = error ? Visibility.Visible : Visibility.Collapsed;
        }


    }
}
