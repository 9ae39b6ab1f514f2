/*
 * Hosts the bottom panel; its code only loads the XAML layout.
 */
namespace RenreVia.UI.UC.Panel
{
    /// <summary>
    /// Bottom.xaml 的交互逻辑
    /// </summary>
    public partial class Bottom : BaseUserControl
    {
        public Bottom()
        {
            InitializeComponent();
        }
    }
}
