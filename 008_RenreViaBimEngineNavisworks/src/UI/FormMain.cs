/*
 * A bare form titled RenreVia, with no controls or behaviour of its own.
 */
using System.Windows.Forms;

namespace RenreVia.BimEngine.Navisworks.UI
{
    /// <summary>
    /// 主窗口（其链接未接到任何控件）
    /// </summary>
    internal class FormMain : Form
    {
        public FormMain()
        {
            Text = "RenreVia";
        }
    }
}
