/*
 * Shows one login-type button whose icon depends on ImageCode and on whether the pointer is over
 * it. Setting ImageCode draws the normal icon, and MouseEnter and MouseLeave redraw it in hover or
 * normal state through ChangeLoginTypeImage, which maps each known code to its pair of images.
 */
using RenreVia;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace RenreVia.UI.UC.Item
{
    /// <summary>
    /// LoginTypeItem.xaml 的交互逻辑
    /// </summary>
    public partial class LoginTypeItem : BaseUserControl
    {

        public LoginTypeItem()
        {
            InitializeComponent();
            this.MouseEnter += LoginTypeItem_MouseEnter;
            this.MouseLeave += LoginTypeItem_MouseLeave;
        }

        private void LoginTypeItem_MouseLeave(object sender, MouseEventArgs e)
        {
            // Passing false restores the normal icon for the current code.
            this.ChangeLoginTypeImage(ImageCode, false);
        }

        private void LoginTypeItem_MouseEnter(object sender, MouseEventArgs e)
        {
            this.ChangeLoginTypeImage(ImageCode, true);
        }

        public override string ImageCode
        {
            get
            {
                return imageCode;
            }
            set
            {
                base.ImageCode = value;

                // The imageCode field is read after the base setter has run, and the icon is drawn
                // unhovered even if the pointer is over the control at that moment.
                this.ChangeLoginTypeImage(imageCode, false);
            }
        }

        public void ChangeLoginTypeImage(string imageCode, bool selected)
        {
            // Only "qq", "weixin" and "galtaria" are known; any other code, or null, leaves the
            // current image unchanged.
            switch (imageCode)
            {
                case "qq":
                    this.StatusImage = selected ? ResourceDefine.图标_QQ_hover : ResourceDefine.图标_QQ;
                    break;
                case "weixin":
                    this.StatusImage = selected ? ResourceDefine.图标_微信_hover : ResourceDefine.图标_微信;
                    break;
                case "galtaria":
                    this.StatusImage = selected ? ResourceDefine.图标_红瓦_hover : ResourceDefine.图标_红瓦;
                    break;
                default:
                    break;
            }
        }

    }
}
