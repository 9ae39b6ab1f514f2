/*
 * Extension methods that show or remove the grey hint text in an empty WinForms TextBox. They send
 * the Win32 EM_SETCUEBANNER message to the box's window handle.
 */
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace ZenlaVia.Core.Utils
{
    public static class TextBoxToolV2
    {
        /// <summary>
        /// lParam is marshalled as a wide string because this message takes Unicode text.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        static extern int SendMessage(System.IntPtr hWnd, int msg, int wParam, [MarshalAs(UnmanagedType.LPWStr)] string lParam);

        private const int EM_SETCUEBANNER = 0x1501;

        /// <summary>
        /// 设置文本框背景提示（水印）
        /// </summary>
        /// <param name="textBox"></param>
        /// <param name="watermark"></param>
        public static void SetWatermark(this TextBox textBox, string watermark)
        {
            // Reading Handle creates the window if it does not exist yet. wParam 0 hides the hint
            // once the box has focus.
            SendMessage(textBox.Handle, EM_SETCUEBANNER, 0, watermark);
        }

        /// <summary>
        /// 清空文本框背景提示
        /// </summary>
        /// <param name="textBox"></param>
        public static void ClearWatermark(this TextBox textBox)
        {
            // Sending an empty string removes the hint.
            SendMessage(textBox.Handle, EM_SETCUEBANNER, 0, string.Empty);
        }
    }
}
