/*
 * Code-behind for the BlockLabel user control; its constructor only loads the XAML-defined content
 * through InitializeComponent.
 */
using System.Windows;
using System.Windows.Controls;

namespace RenreVia.UI.UC.Label
{
    /// <summary>
    /// BlockLabel.xaml 的交互逻辑
    /// </summary>
    public partial class BlockLabel : BaseUserControl
    {
        public BlockLabel()
        {
            InitializeComponent();
        }
    }
}
