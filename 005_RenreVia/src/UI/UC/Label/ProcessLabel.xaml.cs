/*
 * Turns a status keyword into label text and a foreground brush on msg: the text is LabelText2
 * plus a fixed suffix. It then raises a change notification for Status.
 */
using System.Windows;
using System.Windows.Controls;

namespace RenreVia.UI.UC.Label
{
    /// <summary>
    /// ProcessLabel.xaml 的交互逻辑
    /// </summary>
    public partial class ProcessLabel : BaseUserControl
    {
        public ProcessLabel()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Going through the Status setter rather than the field clears LabelText and resets the
        /// brush in one step, and still notifies listeners.
        /// </summary>
        public void Reset()
        {
            this.Status = "";
        }

        public override string Status
        {
            get { return this.status; }
            set
            {
                // Every branch stores value in the field, so Status reads back whatever was
                // assigned, even an unknown keyword.
                switch (value)
                {
                    case "process":
                        this.status = value;
                        // For example, with LabelText2 set to "Save", "process" yields "Save中...".
                        this.LabelText = this.LabelText2 + "中...";
                        this.msg.Foreground = ResourceDefine.状态_白色;
                        break;
                    case "success":
                        this.status = value;
                        this.LabelText = this.LabelText2 + "成功";
                        this.msg.Foreground = ResourceDefine.状态_绿色;
                        break;
                    case "fail":
                        this.status = value;
                        this.LabelText = this.LabelText2 + "失败";
                        this.msg.Foreground = ResourceDefine.状态_红色;
                        break;
                    case "":
                        this.status = value;
                        this.LabelText = "";
                        this.msg.Foreground = ResourceDefine.状态_白色;
                        break;
                    // Any unrecognised keyword gives the same text and brush as the empty string.
                    default:
                        this.status = value;
                        this.LabelText = "";
                        this.msg.Foreground = ResourceDefine.状态_白色;
                        break;
                }

                // Raised on every assignment, even when the value is unchanged.
                invokePropertyChanged("Status");
            }
        }
    }
}
