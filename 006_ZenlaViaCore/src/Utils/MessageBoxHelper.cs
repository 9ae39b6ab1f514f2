/*
 * Shows modal Windows Forms message boxes on the calling thread. ShowMessageBoxSystem forwards to
 * ShowMessageBox with a fixed title, and ShowMessageAskBox reduces an OK/Cancel box to a bool.
 */
using ZenlaVia.Core.Log;
using System.Windows;
using System.Windows.Forms;

namespace ZenlaVia.Core.Utils
{
    public class MessageBoxHelper
    {
        /// <summary>
        /// 统一弹出提示框
        /// </summary>
        /// <param name="message"></param>
        public static void ShowMessageBoxSystem(string message)
        {
            // Uses a fixed title and the Asterisk icon, with only an OK button.
            ShowMessageBox("提示", message, MessageBoxIcon.Asterisk);
        }

        /// <summary>
        /// 统一弹出提示框
        /// </summary>
        /// <param name="title"></param>
        /// <param name="message"></param>
        /// <param name="icon"></param>
        public static void ShowMessageBox(string title, string message, MessageBoxIcon icon = MessageBoxIcon.Asterisk)
        {
            System.Windows.Forms.MessageBox.Show(message, title, MessageBoxButtons.OK, icon);
        }

        /// <summary>
        /// 弹出确认框
        /// </summary>
        /// <param name="title"></param>
        /// <param name="message"></param>
        public static bool ShowMessageAskBox(string title, string message)
        {
            // Only OK gives true. Cancel, Esc and closing the window all return Cancel, which
            // gives false.
            return System.Windows.Forms.MessageBox.Show(message, title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.OK;
        }
    }
}
