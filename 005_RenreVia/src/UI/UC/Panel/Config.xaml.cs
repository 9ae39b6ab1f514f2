/*
 * Shows the BDIP and local-server connection details from AppData as a one-time snapshot, and
 * opens the local model folder when its label is clicked. BindData must be called to fill or
 * refresh the view, and it can be called repeatedly without stacking click handlers.
 */
using ZenlaVia.Core.Commons;
using System.Windows;
using System.Windows.Input;

namespace RenreVia.UI.UC.Panel
{
    /// <summary>
    /// Config.xaml 的交互逻辑
    /// </summary>
    public partial class Config : BaseUserControl
    {
        public Config()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Binds the same connection fields as the About panel, without the app name or version.
        /// </summary>
        public void BindData(bool clean = false)
        {
            // Rebuilding the anonymous object on each call is the only way new AppData values
            // reach the bindings.
            this.DataContext = new
            {
                BdipId = AppData.BdipCode + " - " + AppData.BdipName,
                BdipServerUrl = (AppData.IsApiKind2Cloud ? AppData.BdipCloudServerUrl : AppData.BdipServerUrl),
                LocalModelPath = AppData.LocalModelFullPath,
                LocalServerPort = AppData.LocalServerPort,
                ProxyServerClientNo = AppData.ClientNo,
            };

            // 本地文件链接事件绑定
            localModelPath.MouseLeftButtonDown -= LocalModelPath_MouseLeftButtonDown;
            localModelPath.MouseLeftButtonDown += LocalModelPath_MouseLeftButtonDown;
        }

        /// <summary>
        /// 跳转到本地文件夹
        /// </summary>
        private void LocalModelPath_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // An empty path is skipped, while a null Content would throw at ToString.
            string openPath = localModelPath.Content.ToString();
            if (!string.IsNullOrEmpty(openPath))
            {
                System.Diagnostics.Process.Start(openPath);
            }
        }
    }
}
