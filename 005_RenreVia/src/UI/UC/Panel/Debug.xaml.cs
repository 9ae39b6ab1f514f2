/*
 * Hosts the debug panel; its code only loads the XAML layout.
 */
namespace RenreVia.UI.UC.Panel
{
    /// <summary>
    /// Debug.xaml 的交互逻辑
    /// </summary>
    public partial class Debug : BaseUserControl
    {
        public Debug()
        {
            InitializeComponent();
        }
    }
}
