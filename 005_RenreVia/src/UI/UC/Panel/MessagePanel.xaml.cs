/*
 * Lists the data of the current notification windows, skipping null Data from
 * ControllerHolder.Dialogs, or clears the list when clean is true.
 */
using System.Linq;
using RenreVia.Common;

namespace RenreVia.UI.UC.Panel
{
    /// <summary>
    /// 消息面板：当前的桌面提示（ControllerHolder 中按任务号保存的提示窗）
    /// </summary>
    public partial class MessagePanel : BaseUserControl
    {
        public MessagePanel()
        {
            InitializeComponent();
        }

        public void BindData(bool clean = false)
        {
            listMessage.ItemsSource = clean ? null : ControllerHolder.Dialogs.Values.Where(d => d.Data != null).Select(d => d.Data).ToList();
        }
    }
}
