/*
 * Shows whether this machine's license is activated and lets the user submit a license request
 * with company, name, phone and email. The constructor only builds the layout, so the state label
 * stays blank until a caller runs ShowLicenseInfo. The request button sends the typed fields
 * together with the user and client data held in AppData, then writes the platform's answer into
 * the result label.
 */
using RenreVia.BimEngine.Revit.Core.Api;
using RenreVia.BimEngine.Revit.Core.Common;
using Obmevan.Libs.License.Types;
using ResultEntity = ZenlaVia.Core.Model.ResultEntity;
using System;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Revit.UI
{
    /// <summary>
    /// 证书：授权状态，及向平台申请许可证
    /// </summary>
    public class LicenseForm : Form
    {
        private readonly Label labelState = new Label { AutoSize = true };
        private readonly TextBox textBoxCompany = new TextBox { Width = 220 };
        private readonly TextBox textBoxName = new TextBox { Width = 220 };
        private readonly TextBox textBoxPhone = new TextBox { Width = 220 };
        private readonly TextBox textBoxEmail = new TextBox { Width = 220 };
        private readonly Label labelResult = new Label { AutoSize = true };

        public LicenseForm()
        {
            Text = "证书";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;

            Button buttonRequest = new Button { Text = "申请许可证", AutoSize = true };
            buttonRequest.Click += buttonRequest_Click;

            // With two columns, controls fill the table row by row in the order they are added, so
            // each caption label pairs with the control after it, and the button shares the last
            // row with the result label.
            TableLayoutPanel table = new TableLayoutPanel { ColumnCount = 2, AutoSize = true, Padding = new Padding(10) };
            table.Controls.Add(new Label { Text = "授权状态", AutoSize = true });
            table.Controls.Add(labelState);
            table.Controls.Add(new Label { Text = "公司", AutoSize = true });
            table.Controls.Add(textBoxCompany);
            table.Controls.Add(new Label { Text = "姓名", AutoSize = true });
            table.Controls.Add(textBoxName);
            table.Controls.Add(new Label { Text = "电话", AutoSize = true });
            table.Controls.Add(textBoxPhone);
            table.Controls.Add(new Label { Text = "邮箱", AutoSize = true });
            table.Controls.Add(textBoxEmail);
            table.Controls.Add(buttonRequest);
            table.Controls.Add(labelResult);
            Controls.Add(table);
        }

        /// <summary>
        /// 读取本机授权状态
        /// </summary>
        public void ShowLicenseInfo()
        {
            // A null result means the license info could not be read and is shown as a load
            // failure; otherwise only IsActivated picks the text.
            LicenseInfo licenseInfo = App.GetLicenseInfo(true, null);
            if (licenseInfo == null)
            {
                labelState.Text = "授权信息加载失败";
            }
            else
            {
                labelState.Text = licenseInfo.IsActivated ? "已激活" : "未激活";
            }
        }

        /// <summary>
        /// 向平台提交许可证申请
        /// </summary>
        private void buttonRequest_Click(object sender, EventArgs e)
        {
            var user = AppData.RenreViaEntityInfo;
            // With no user in AppData, user?.id + "" yields an empty string and user?.lastname
            // yields null. AppData.ClientNo fills two arguments, and the text boxes go through as
            // typed.
            ResultEntity result = CloudBdipApi.RequestLicense(AppData.BdipCode, user?.id + "", user?.lastname, AppData.ClientNo, AppData.ClientNo,
                textBoxCompany.Text, textBoxName.Text, textBoxPhone.Text, textBoxEmail.Text);
            // The error text prefers result.message and falls back to result.msg when message is
            // null.
            labelResult.Text = result.ReadIsOk() ? "申请已提交" : "申请失败：" + (result.message ?? result.msg);
        }
    }
}
