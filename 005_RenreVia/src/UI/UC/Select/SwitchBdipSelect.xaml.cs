/*
 * A user control that shows a dropdown image once loaded and picks its status image from a code
 * string. Setting ImageCode to "f1", "f2" or "f3" selects one of three resource images before the
 * code is stored in the base class.
 */
using System.Windows;
using System.Windows.Controls;

namespace RenreVia.UI.UC.Select
{
    /// <summary>
    /// SwitchBdipSelect.xaml 的交互逻辑
    /// </summary>
    public partial class SwitchBdipSelect : BaseUserControl
    {

        public SwitchBdipSelect()
        {
            InitializeComponent();
            this.Loaded += SwitchBdipSelect_Loaded;
        }

        private void SwitchBdipSelect_Loaded(object sender, RoutedEventArgs e)
        {
            imgSelect.Source = ResourceDefine.D登录下拉;
            this.AttachEventsNormal(imgSelect);
        }

        public override string ImageCode
        {
            get
            {
                return base.ImageCode;
            }
            set
            {
                // Codes match exactly and are case-sensitive; any other value, including null,
                // leaves StatusImage unchanged.
                if ("f1" == value)
                {
                    this.StatusImage = ResourceDefine.D登录平台;
                }
                else if ("f2" == value)
                {
                    this.StatusImage = ResourceDefine.D登录id;
                }
                else if ("f3" == value)
                {
                    this.StatusImage = ResourceDefine.D登录password;
                }

                // The code is stored even when it matched no image.
                base.ImageCode = value;
            }
        }

    }
}
