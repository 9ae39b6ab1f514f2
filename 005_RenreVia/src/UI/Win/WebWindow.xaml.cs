/*
 * Hosts the model extraction page in an embedded browser. InitExtractModel stores the
 * ExtractModelInfo, prefills the new name and loads the platform page. Selected element ids arrive
 * through the event bus into extractModel.Dbids, and RefreshButton allows extraction only with a
 * model, at least one parsed id and a name. The extract button hands the model, name and ids to a
 * BackgroundWorker that calls ExtractModelService.Extract, while events from that service update
 * the progress on the UI thread. Closing only hides the window, so extractModel is kept between
 * uses.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Dwg;
using ZenlaVia.Core.Model.Extract;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Service.cef;

namespace RenreVia.UI.Win
{
    /// <summary>
    /// 网页窗口：模型拆分（提取构件为新模型）。平台页面选中的构件（本地桥 extractModeGo 或页面回调 extractModel）
    /// 经 ExtractModelService.Extract 生成新模型并上传
    /// </summary>
    public partial class WebWindow : BaseWindow
    {
        /// <summary>
        /// Stays null until InitExtractModel runs; while it is null, ShowWindow shows the help
        /// page.
        /// </summary>
        private ExtractModelInfo extractModel;
        private BackgroundWorker backgroundWorkerExtract;

        public WebWindow()
        {
            InitializeComponent();
            webBrowser.ObjectForScripting = new CallbackObjectForJs();
            labelClose.MouseLeftButtonDown += (sender, e) => { e.Handled = true; Hide(); };
            btnExtract.MouseLeftButtonDown += BtnExtract_MouseLeftButtonDown;
            // While an extraction runs, clicking the mask does not dismiss it.
            maskGrid.MouseLeftButtonDown += (sender, e) => { if (!backgroundWorkerExtract.IsBusy) maskGrid.Visibility = Visibility.Collapsed; };
            backgroundWorkerExtract = new BackgroundWorker();
            backgroundWorkerExtract.DoWork += BackgroundWorkerExtract_DoWork;
            backgroundWorkerExtract.RunWorkerCompleted += BackgroundWorkerExtract_RunWorkerCompleted;
            EventBusService.Instance.OnClickMouse += EventBus_OnClickMouse;
            ExtractModelService.Instance.OnClickMouse += ExtractModel_OnClickMouse;
            // 窗口只隐藏，供下次使用；程序退出时照常关闭
            Closing += (sender, e) => { e.Cancel = true; Hide(); };
        }

        /// <summary>
        /// 显示窗口；还没有要拆分的模型时显示模型拆分的帮助页面
        /// </summary>
        public void ShowWindow()
        {
            Show();
            Activate();
            // With a model already loaded, the current page and title are left as they are.
            if (extractModel == null)
            {
                labelTitle.Content = App.Language.Equals("en-US") ? "Extract model" : "模型拆分";
                btnExtract.Selected = false;
                // Navigation errors are swallowed so the window still opens.
                try
                {
                    webBrowser.Navigate(AppData.HelpVideoUrlExtractModel);
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// 打开模型拆分：显示模型页面和选中的构件
        /// </summary>
        public void InitExtractModel(ExtractModelInfo model)
        {
            if (model == null)
                return;
            extractModel = model;
            bool isEn = App.Language.Equals("en-US");
            labelTitle.Content = (isEn ? "Extract model: " : "模型拆分：") + model.ModelName;
            labelModelName.Content = isEn ? "New model name" : "新模型名称";
            btnExtract.LabelText = isEn ? "Extract" : "提取";
            // The default name is the source name plus a suffix; for example, Tower in English
            // gives Tower-extract.
            textModelName.Text = model.ModelName + "-" + (isEn ? "extract" : "提取");
            // The button reflects the current Dbids of the new model; later selections update it
            // through the event bus.
            RefreshButton();
            // Without a logged-in user no page is loaded and the previous page stays.
            if (AppData.MyInfo != null)
            {
                string url = AppData.Get_BdipServerExtractModelUrl(AppData.MyInfo.loginid, AppData.MyInfo.password, AppData.MyInfo.id + "", model.ModelId, model.ProjectId, true);
                try
                {
                    webBrowser.Navigate(url);
                }
                catch (Exception)
                {
                }
            }
        }

        private List<int> ReadDbIds()
        {
            List<int> dbIds = new List<int>();
            if (extractModel != null && !string.IsNullOrEmpty(extractModel.Dbids))
            {
                // Parses comma-separated ids, skipping empty and non-numeric parts; for example,
                // "12, 7,,x,30" gives 12, 7 and 30.
                foreach (string s in extractModel.Dbids.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    int id;
                    if (int.TryParse(s.Trim(), out id))
                        dbIds.Add(id);
                }
            }
            return dbIds;
        }

        private void RefreshButton()
        {
            // Selected serves as the enabled flag: the click handler starts nothing unless it is
            // true.
            btnExtract.Selected = extractModel != null && ReadDbIds().Count > 0 && !string.IsNullOrEmpty(textModelName.Text);
        }

        /// <summary>
        /// 页面回调（extractModel）传来新选中的构件
        /// </summary>
        private void EventBus_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            if ("extract_model_init_start" == eventCode && data != null)
            {
                Dispatcher.BeginInvoke(new Action(() =>
                {
                    // Selections that arrive before a model has been opened are dropped.
                    if (extractModel != null)
                    {
                        extractModel.Dbids = data + "";
                        RefreshButton();
                    }
                }));
            }
        }

        private void BtnExtract_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            e.Handled = true;
            // Recomputed before the check because the name box may have changed since the last
            // refresh; for example, a cleared name blocks extraction.
            RefreshButton();
            // IsBusy prevents a second run while one is in progress.
            if (btnExtract.Selected && !backgroundWorkerExtract.IsBusy)
            {
                maskGrid.Visibility = Visibility.Visible;
                progress.Value = 0;
                labelProgress.Content = string.Empty;
                // Arguments are captured on the UI thread, so the worker reads no controls.
                backgroundWorkerExtract.RunWorkerAsync(new object[] { extractModel, textModelName.Text, ReadDbIds() });
            }
        }

        private void BackgroundWorkerExtract_DoWork(object sender, DoWorkEventArgs e)
        {
            object[] args = (object[])e.Argument;
            ExtractModelInfo model = (ExtractModelInfo)args[0];
            // Extract receives Local3dsvfFullUrl, the new name, the ids, the project id and the
            // model id; its return value becomes e.Result.
            e.Result = ExtractModelService.Instance.Extract(model.Local3dsvfFullUrl, (string)args[1], (List<int>)args[2], model.ProjectId, model.ModelId);
        }

        private void BackgroundWorkerExtract_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            bool isEn = App.Language.Equals("en-US");
            // An exception thrown in Extract is treated like a failed result.
            ResultEntity result = e.Error == null ? e.Result as ResultEntity : null;
            if (result == null || !result.ReadIsOk())
            {
                string code = result == null ? null : result.code;
                // ResultCode_103 gets the authorization message and every other failure the
                // generic text; on success nothing is written here, and the extract_model_success
                // handler sets the label.
                labelProgress.Content = ConstantDefine.ResultCode_103 == code
                    ? (isEn ? "Not authorized, please request an authorization" : "未授权，请先申请轻量化授权")
                    : (isEn ? "Extract failed" : "模型提取失败");
            }
        }

        private void ExtractModel_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            ModelData modelData = data as ModelData;
            // Events without ModelData, or with codes outside the extract_model_ prefix, are
            // ignored; other codes with the prefix still move the bar.
            if (!eventCode.StartsWith("extract_model_") || modelData == null)
                return;
            Dispatcher.BeginInvoke(new Action(() =>
            {
                bool isEn = App.Language.Equals("en-US");
                // For example, Percent 40 on a start or doing event sets the bar to 40 and the
                // label to Extracting...40%.
                progress.Value = modelData.Percent;
                switch (eventCode)
                {
                    case "extract_model_start":
                    case "extract_model_doing":
                        labelProgress.Content = (isEn ? "Extracting..." : "模型提取中...") + modelData.Percent + "%";
                        break;
                    case "extract_model_success":
                        labelProgress.Content = isEn ? "The model is extracted and uploaded in the background" : "模型提取成功，正在后台上传";
                        break;
                    case "extract_model_fail":
                        labelProgress.Content = isEn ? "Extract failed" : "模型提取失败";
                        break;
                }
            }));
        }
    }
}
