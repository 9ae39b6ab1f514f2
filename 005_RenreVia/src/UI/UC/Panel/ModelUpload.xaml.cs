using System;
using System.Windows;
using System.Windows.Input;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Task;

namespace RenreVia.UI.UC.Panel
{
    /// <summary>
    /// 模型上传队列：分配给本机的上传任务（ModelFileUploadService.UploadTaskList），上传事件到达时刷新
    /// </summary>
    public partial class ModelUpload : BaseUserControl
    {
        public ModelUpload()
        {
            InitializeComponent();
            ModelFileUploadService.Instance.OnClickMouse += ModelFileUpload_OnClickMouse;
            btnUploadNow.MouseLeftButtonDown += BtnUploadNow_MouseLeftButtonDown;
        }

        public void BindData(bool clean = false)
        {
            dataGrid.ItemsSource = null;
            dataGrid.ItemsSource = clean ? null : ModelFileUploadService.Instance.UploadTaskList;
            bool isEn = App.Language.Equals("en-US");
            labelStatus.Content = ModelFileUploadService.Instance.Running
                ? (isEn ? "Upload service: running" : "模型上传服务：运行中")
                : (isEn ? "Upload service: stopped" : "模型上传服务：已停止");
        }

        private void ModelFileUpload_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            if (eventCode.StartsWith("back_service_callback_upload_"))
            {
                Dispatcher.BeginInvoke(new Action(() => BindData()));
            }
        }

        /// <summary>
        /// 重新启动上传任务：立即查询本机的上传任务并上传
        /// </summary>
        private void BtnUploadNow_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            UploadTask.Instance.StartTask();
            BindData();
        }
    }
}
