/*
 * Lists the current user's models with their download state and lets the user add them to or
 * remove them from the download queue. BindData loads the models from ProjecModelService and joins
 * each with its ModelDownState and its queue membership. The download and suspend buttons change
 * DownLoadModelQueue and then rebind. Each queue operation uses the cloud or the server queue
 * according to AppData.IsApiKind2Cloud.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Model.Down;
using ZenlaVia.Core.Model.Vto;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Task;
using ZenlaVia.Core.Utils;

namespace RenreVia.UI.UC.Panel
{
    /// <summary>
    /// 我的模型：当前用户可下载的模型及其下载状态；下载即把模型 id 放入 DownLoadModelQueue，由下载任务下载到本地模型目录
    /// </summary>
    public partial class Model : BaseUserControl
    {
        public Model()
        {
            InitializeComponent();
            btnDownload.MouseLeftButtonDown += BtnDownload_MouseLeftButtonDown;
            btnSuspend.MouseLeftButtonDown += BtnSuspend_MouseLeftButtonDown;
            btnOpen.MouseLeftButtonDown += BtnOpen_MouseLeftButtonDown;
            btnRefresh.MouseLeftButtonDown += (sender, e) => BindData();
            // MainWindow routes this event to its left menu handler, so the project page opens as
            // if picked from the menu.
            btnProject.MouseLeftButtonDown += (sender, e) => OnClickMouseInvoke("menu_click_selected", ConstantDefine.菜单_menu_项目, this, e);
        }

        /// <summary>
        /// 从服务器读取我的模型（ProjecModelService.LoadProjectModels），与本地下载状态、下载队列合成列表
        /// </summary>
        public void BindData(bool clean = false)
        {
            if (clean)
            {
                // On clean the previous ModelVersionList is dropped before LoadProjectModels runs.
                ProjecModelService.Instance.ModelVersionList = null;
            }
            List<ProjectModelVto> rows = new List<ProjectModelVto>();
            // Without a logged-in user the grid gets an empty list and the count shows 0.
            if (AppData.MyInfo != null)
            {
                ProjecModelService.Instance.LoadProjectModels();
                Dictionary<string, ModelDownState> states = ProjecModelService.Instance.ModelDownStateList;
                foreach (var item in ProjecModelService.Instance.ModelVersionList)
                {
                    LvmDto lvm = item.Value;
                    // A model with no download state shows "-"; otherwise LabelUtil turns the
                    // state into a status or progress label.
                    ModelDownState state = states.ContainsKey(item.Key) ? states[item.Key] : null;
                    // The queue check uses the id as a string, for example 42 becomes "42", the
                    // same key form the buttons add and remove.
                    rows.Add(new ProjectModelVto
                    {
                        lvmid = lvm.id,
                        lvmname = lvm.name,
                        modelVersion = (int)lvm.modelVersion,
                        url = lvm.url,
                        statelabel = state == null ? "-" : LabelUtil.Get下载状态或进度(state),
                        InDownQueue = IsInQueue(lvm.id + ""),
                    });
                }
            }
            dataGrid.ItemsSource = rows;
            labelCount.Content = (App.Language.Equals("en-US") ? "Models: " : "模型数：") + rows.Count;
        }

        private static bool IsInQueue(string lvmid)
        {
            // Reads the same queue that the buttons would change under the current API kind.
            return AppData.IsApiKind2Cloud
                ? DownLoadModelQueue.Instance.CloudQueue.ContainsKey(lvmid)
                : DownLoadModelQueue.Instance.BdipQueue.ContainsKey(lvmid);
        }

        private List<ProjectModelVto> SelectedRows
        {
            // Returns a new list, so the loops can run while BindData replaces the grid source.
            get { return dataGrid.SelectedItems.OfType<ProjectModelVto>().ToList(); }
        }

        /// <summary>
        /// 选中的模型放入下载队列，并立即运行下载任务
        /// </summary>
        private void BtnDownload_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            List<ProjectModelVto> rows = SelectedRows;
            if (rows.Count == 0)
                return;
            AppData.buttonStatus = "";
            foreach (ProjectModelVto row in rows)
            {
                if (AppData.IsApiKind2Cloud)
                    DownLoadModelQueue.Instance.AddCloudQueue(row.lvmid + "");
                else
                    DownLoadModelQueue.Instance.AddBdipQueue(row.lvmid + "");
            }
            // BindData reloads afterwards so the queued rows show their new queue flag.
            DownloadTask.Instance.StartTask();
            BindData();
        }

        /// <summary>
        /// 选中的模型移出下载队列
        /// </summary>
        private void BtnSuspend_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // With no selection the loop does nothing and BindData still reloads.
            foreach (ProjectModelVto row in SelectedRows)
            {
                if (AppData.IsApiKind2Cloud)
                    DownLoadModelQueue.Instance.RemoveCloudQueue(row.lvmid + "");
                else
                    DownLoadModelQueue.Instance.RemoveBdipQueue(row.lvmid + "");
            }
            BindData();
        }

        /// <summary>
        /// 在浏览器中打开模型页面
        /// </summary>
        private void BtnOpen_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Only the first selected row is opened; with no selection nothing happens.
            ProjectModelVto row = SelectedRows.FirstOrDefault();
            if (row != null)
            {
                ExtractModelService.Instance.OpenUrl(row.lvmid + "", null);
            }
        }
    }
}
