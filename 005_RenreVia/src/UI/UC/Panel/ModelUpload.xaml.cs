/*
 * Shows the upload task list of ModelFileUploadService and rebinds it whenever the service raises
 * an event whose code starts with back_service_callback_upload_.
 */
using System;
using ZenlaVia.Core.Service;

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
        }

        public void BindData(bool clean = false)
        {
            // Setting null first makes the grid rebuild even when the same list object is bound
            // again.
            dataGrid.ItemsSource = null;
            dataGrid.ItemsSource = clean ? null : ModelFileUploadService.Instance.UploadTaskList;
        }

        private void ModelFileUpload_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            if (eventCode.StartsWith("back_service_callback_upload_"))
            {
                // The rebind is posted to the dispatcher so the grid is touched only on its own
                // thread.
                Dispatcher.BeginInvoke(new Action(() => BindData()));
            }
        }
    }
}
