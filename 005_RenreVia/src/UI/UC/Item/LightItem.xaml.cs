/*
 * Shows a selectable status light whose image is green when selected and red when not. A left
 * click selects it and reports the selection through the base click event, with the control's Name
 * as data.
 */
using RenreVia;
using ZenlaVia.Core.Model.Conf;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace RenreVia.UI.UC.Item
{
    /// <summary>
    /// LightItem.xaml 的交互逻辑
    /// </summary>
    public partial class LightItem : BaseUserControl
    {
        public LightItem()
        {
            InitializeComponent();
            AttachEventsNormal(this);

            this.MouseLeftButtonDown += LightItem_MouseLeftButtonDown;
        }

        private void LightItem_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // An already selected light ignores further clicks, so "menu_click_selected" is raised
            // once per change to selected.
            if (!Selected)
            {
                Selected = true;
                OnClickMouseInvoke("menu_click_selected", this.Name, sender, e);
            }
        }

        public override bool Selected
        {
            get
            {
                return base.Selected;
            }

            set
            {
                base.Selected = value;
                this.StatusImage = value ? ResourceDefine.图标_灯_绿 : ResourceDefine.图标_灯_红;
            }
        }
    }
}
