/*
 * Shows the current user's profile by binding AppData.MyInfo as the data context; BindData ignores
 * its clean flag.
 */
using ZenlaVia.Core.Commons;
using System.Windows;
using System.Windows.Controls;

namespace RenreVia.UI.UC.Panel
{
    /// <summary>
    /// MyInfo.xaml 的交互逻辑
    /// </summary>
    public partial class MyInfo : BaseUserControl
    {
        public MyInfo()
        {
            InitializeComponent();
        }

        public void BindData(bool clean = false)
        {
            this.DataContext = AppData.MyInfo;
        }

    }
}
