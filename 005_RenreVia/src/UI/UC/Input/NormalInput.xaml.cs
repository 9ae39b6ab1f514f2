/*
 * Provides a general text input with a placeholder label that tracks whether the box is empty.
 * Clicking or hovering pulls focus into the box; gaining focus hides the label, while losing focus
 * or any text change shows it again when the text is empty. Unlike the login inputs, all text box
 * and mouse handlers are wired here in the constructor, and ShowOrHideLabel is the single place
 * that derives the label's state from the text.
 */
using ZenlaVia.Core;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace RenreVia.UI.UC.Input
{
    /// <summary>
    /// NormalInput.xaml 的交互逻辑
    /// </summary>
    public partial class NormalInput : BaseUserControl
    {
        public NormalInput()
        {
            InitializeComponent();

            this.textValue.TextChanged += TextValue_TextChanged;
            this.MouseLeftButtonDown += LoginInput_MouseLeftButtonDown;

            this.textLabel.MouseEnter += TextLabel_MouseEnter;
            this.textValue.MouseEnter += TextValue_MouseEnter;
            this.textValue.MouseLeave += TextValue_MouseLeave;
            this.textValue.GotFocus += TextValue_GotFocus;
            this.textValue.LostFocus += TextValue_LostFocus;
        }

        private void TextValue_MouseLeave(object sender, MouseEventArgs e)
        {
            // The pointer leaving the box asks for focus on the control itself; if focus actually
            // moves, LostFocus re-evaluates the label.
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
            Visibility visibility;
            // Example: deleting the only character of "a" leaves an empty string, so the label
            // turns Visible again even while the box still has focus; typing "a" into an empty box
            // hides it.
            if (String.IsNullOrEmpty(textValue.Text))
            {
                visibility = Visibility.Visible;
            }
            else
            {
                visibility = Visibility.Hidden;
            }
            // Assigning only on a real change avoids setting the dependency property again to the
            // value it already holds.
            if (visibility != textLabel.Visibility) textLabel.Visibility = visibility;
        }

        private void LoginInput_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // A click anywhere on the control puts the caret in the box; the check skips Focus
            // when the box already has it.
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



        private void TextValue_FocusableChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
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
    }
}
