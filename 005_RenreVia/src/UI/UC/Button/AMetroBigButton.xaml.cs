/*
 * Hover dims the whole button to 0.85 opacity and leaving restores 1. Setting Selected repaints
 * the border before the base setter stores the value and raises PropertyChanged.
 */
using System.Windows.Input;

namespace RenreVia.UI.UC.Button
{
    /// <summary>
    /// 大按钮：Selected 为可用（蓝色），否则为灰色
    /// </summary>
    public partial class AMetroBigButton : BaseUserControl
    {
        public AMetroBigButton()
        {
            InitializeComponent();
            MouseEnter += (sender, e) => Opacity = 0.85;
            MouseLeave += (sender, e) => Opacity = 1;
        }

        public override bool Selected
        {
            get { return base.Selected; }
            set
            {
                border.Background = value ? ResourceDefine.淡蓝色 : ResourceDefine.灰色;
                base.Selected = value;
            }
        }
    }
}
