/*
 * One form serves two views. LoadAuthorLicenseInfo shows the local license state from the Bim or
 * BimDwg library and shows the request panel only when the license isn't activated.
 * LoadAuthorizedTimeInfo asks the cloud API for the account's authorized time and always hides
 * that panel. Both write the same title, state, client-number and result fields, so whichever ran
 * last decides what the form shows. The request button sends the typed fields plus AppData
 * identity to the license request, and the outcome appears in textResult.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Input;
using Obmevan.Libs.License.Types;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Libs.Bim;
using ZenlaVia.Core.Libs.BimDwg;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.CloudApi;
using ZenlaVia.Core.Utils;

namespace RenreVia.UI.UC.Item
{
    /// <summary>
    /// 授权表单：轻量化/多模授权的状态与申请（CloudBdipApi.RequestLicense），或云平台账号的授权时间；
    /// 关闭时发出 command_cancel
    /// </summary>
    public partial class LicenseFormItem : BaseUserControl
    {
        public LicenseFormItem()
        {
            InitializeComponent();
            labelClose.MouseLeftButtonDown += (sender, e) => OnClickMouseInvoke("command_cancel", null, this, e);
            btnRequest.MouseLeftButtonDown += BtnRequest_MouseLeftButtonDown;
        }

        /// <summary>
        /// 申请的授权类型（轻量化、多模）
        /// </summary>
        public ConstantDefine.LicenseRequestTypeDefine LicenseRequestType { get; set; }

        private bool IsEn
        {
            // An exact, case-sensitive match: zh-HK, ru-RU and every other value get the Chinese
            // texts.
            get { return App.Language.Equals("en-US"); }
        }

        /// <summary>
        /// 显示授权状态（DWG 轻量化用 BimDwgApp，其它用 BimApp），未激活时可申请授权
        /// </summary>
        public void LoadAuthorLicenseInfo(bool dwg = false)
        {
            LicenseInfo licenseInfo = dwg ? BimDwgApp.GetLicenseInfo() : BimApp.GetLicenseInfo();
            // A null license counts as not activated.
            bool activated = licenseInfo != null && licenseInfo.IsActivated;
            labelTitle.Content = IsEn ? "Authorization" : "轻量化授权管理";
            textState.Text = activated
                ? (IsEn ? "Authorized" : "已授权")
                : (IsEn ? "Not authorized on this computer" : "本机未授权，请申请授权");
            textClientNo.Text = (IsEn ? "Client No: " : "本机编号：") + AppData.ClientNo;
            requestPanel.Visibility = activated ? Visibility.Collapsed : Visibility.Visible;
            textResult.Text = string.Empty;
        }

        /// <summary>
        /// 显示云平台账号的授权时间和已绑定的机器数
        /// </summary>
        public void LoadAuthorizedTimeInfo(bool dwg = false)
        {
            // Title, hidden panel and default state are set first, so every early return below
            // still leaves a complete view.
            labelTitle.Content = IsEn ? "Authorized time" : "授权时间";
            requestPanel.Visibility = Visibility.Collapsed;
            textClientNo.Text = (IsEn ? "Client No: " : "本机编号：") + AppData.ClientNo;
            textResult.Text = string.Empty;
            textState.Text = IsEn ? "No authorized time" : "暂无授权时间";
            // Without a logged-in user, the default text stays.
            if (AppData.MyInfo == null)
                return;
            // The cloud call runs synchronously on the calling thread, normally the UI thread.
            ResultEntity result = CloudBdipApi.GetAuthorizedTimeById(AppData.MyInfo.id);
            // A null result, a failed result or an empty list keeps the default text.
            List<BimUser> users = result != null && result.ReadIsOk() ? JsonHelper.DeserializeList<BimUser>(result.data) : null;
            if (users != null && users.Count > 0)
            {
                // Only the first user returned is shown.
                BimUser user = users[0];
                // hardId is a comma-separated list, and ClientNo must equal one whole item: with
                // "A1,B2", ClientNo B2 counts as bound but B does not.
                bool bound = !string.IsNullOrEmpty(user.hardId) && Array.IndexOf(user.hardId.Split(','), AppData.ClientNo) >= 0;
                textState.Text = (IsEn ? "Authorized until: " : "授权截止：") + user.authorizedTime
                    + (IsEn ? "\nBound computers: " : "\n可绑定机器数：") + user.bindNumber
                    + (IsEn ? (bound ? "\nThis computer is bound" : "\nThis computer is not bound") : (bound ? "\n本机已绑定" : "\n本机未绑定"));
            }
        }

        private void BtnRequest_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Without a logged-in user, the click is silently ignored.
            if (AppData.MyInfo == null)
                return;
            // Only name and phone are required; company and email may be empty. IsNullOrEmpty lets
            // text made only of spaces pass.
            if (string.IsNullOrEmpty(textName.Text) || string.IsNullOrEmpty(textPhone.Text))
            {
                textResult.Text = IsEn ? "Please enter the name and phone" : "请填写申请人和电话";
                return;
            }
            // The request is sent synchronously inside the click handler. ClientNo fills two
            // argument positions, the user id becomes a string by concatenation, and the enum is
            // sent as its numeric value.
            ResultEntity result = CloudBdipApi.RequestLicense(AppData.BdipCode, AppData.MyInfo.id + "", AppData.MyInfo.lastname, AppData.ClientNo, AppData.ClientNo,
                textCompany.Text, textName.Text, textPhone.Text, textEmail.Text, (int)LicenseRequestType);
            // On failure, message is used and msg replaces it when message is null. A null result
            // adds no detail text.
            textResult.Text = result != null && result.ReadIsOk()
                ? (IsEn ? "Request sent" : "授权申请已提交")
                : (IsEn ? "Request failed" : "授权申请失败") + (result == null ? "" : " " + (result.message ?? result.msg));
        }
    }
}
