/*
 * Shares state between the plug-in's forms through static fields and shows message boxes that all
 * carry one caption. isFirstClick is a string holding "true" or "false", not a bool. The two ask
 * helpers differ only in their buttons: Yes/No returns true for Yes, OK/Cancel returns true for
 * OK, and any other result gives false.
 */
using System.Windows.Forms;

namespace RenreVia.BimEngine.Navisworks.Helpers
{
    /// <summary>
    /// 窗体间共享的状态（模型名称、上传权限）和提示框
    /// </summary>
    public static class FormHelper
    {
        /// <summary>
        /// 当前用户在所选项目中有上传（新建）权限
        /// </summary>
        public static bool isAuthority;

        /// <summary>
        /// 首次点击转换（"true" / "false"）
        /// </summary>
        public static string isFirstClick = "true";

        /// <summary>
        /// 上传的模型的初始权限
        /// </summary>
        public static int maxAuthority;

        /// <summary>
        /// 默认模型名称（重命名窗口的初始值）
        /// </summary>
        public static string modelName;

        /// <summary>
        /// 重命名窗口确认的模型名称
        /// </summary>
        public static string renameStr;

        /// <summary>
        /// Every box shown by these helpers takes this title, so changing it changes all of them.
        /// </summary>
        public const string Caption = "BDIP模型轻量化";

        public static void ShowMessageBox(IWin32Window owner, string message)
        {
            MessageBox.Show(owner, message, Caption, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        /// <summary>
        /// 询问（如失败后是否重试），选“是”返回 true
        /// </summary>
        public static bool ShowMessageAskBox(IWin32Window owner, string message)
        {
            return MessageBox.Show(owner, message, Caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
        }

        /// <summary>
        /// 询问（如是否打开平台），选“确定”返回 true
        /// </summary>
        public static bool ShowMessageAskBoxByMsgBox(IWin32Window owner, string message)
        {
            return MessageBox.Show(owner, message, Caption, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.OK;
        }
    }
}
