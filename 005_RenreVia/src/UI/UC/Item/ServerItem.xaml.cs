/*
 * Represents one server entry in a list, holding its ConfigurationItemEntity and drawing itself
 * red with white text when selected, or with the side background and dim text when not. A mouse
 * click or a call to Click raises "item_click_selected" with that entity as data; the control
 * itself never sets Selected on click.
 */
using RenreVia;
using ZenlaVia.Core.Model.Conf;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace RenreVia.UI.UC.Item
{
    /// <summary>
    /// ServerItem.xaml 的交互逻辑
    /// </summary>
    public partial class ServerItem : BaseUserControl
    {


        public ConfigurationItemEntity configurationItem { get; set; }

        /// <summary>
        /// 构造方法
        /// </summary>
        public ServerItem()
        {
            InitializeComponent();
            AttachEventsNormal(this);

            this.MouseLeftButtonDown += ServerItem_MouseLeftButtonDown;
        }

        private void ServerItem_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.OnClickMouseInvoke("item_click_selected", configurationItem, this, e);
        }

        public void Click()
        {
            // Lets code select this entry as if clicked, but passes null for the event args,
            // unlike a real mouse click.
            this.OnClickMouseInvoke("item_click_selected", configurationItem, this, null);
        }


        /// <summary>
        /// Null when no configuration item has been assigned.
        /// </summary>
        public string BdipCode => configurationItem == null ? null : configurationItem.BdipCode;

        public override bool Selected
        {
            get
            {
                return base.Selected;
            }

            set
            {
                // Colours are applied before the base stores the new value.
                if (value)
                {
                    loginLabel.Foreground = ResourceDefine.状态_白色;
                    this.Background = ResourceDefine.状态_红色X;
                }
                else
                {
                    loginLabel.Foreground = ResourceDefine.状态_淡黑色;
                    this.Background = ResourceDefine.侧边背景色;
                }

                base.Selected = value;
            }
        }
    }
}
