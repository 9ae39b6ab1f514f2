/*
 * Shows this computer's license status. The constructor only builds the layout, so ShowLicenseInfo
 * must be called to fill the label. It chooses between a load failure, not activated and
 * activated.
 */
using Obmevan.Libs.License.Types;
using RenreVia.BimEngine.Navisworks.Core.Common;
using RenreVia.BimEngine.Navisworks.Helpers.Languages;
using System.Drawing;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Navisworks.UI
{
    /// <summary>
    /// 正版授权信息
    /// </summary>
    internal class LicenseForm : Form
    {
        private readonly Label labelInfo;

        public LicenseForm()
        {
            Text = MultiLanguage.GetDefaultLanguage() == "English" ? "License" : "正版授权";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new Size(400, 120);
            labelInfo = new Label { Name = "labelInfo", Location = new Point(12, 12), Size = new Size(376, 60) };
            Controls.Add(labelInfo);
            Button buttonOk = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(313, 82), Size = new Size(75, 26) };
            Controls.Add(buttonOk);
            AcceptButton = buttonOk;
        }

        /// <summary>
        /// 显示本机的授权状态
        /// </summary>
        public void ShowLicenseInfo()
        {
            bool english = MultiLanguage.GetDefaultLanguage() == "English";
            // The form passes itself to App.GetLicenseInfo, and the result decides which of the
            // three messages is shown.
            LicenseInfo licenseInfo = App.GetLicenseInfo(true, this);
            // Null is checked first, so IsActivated is read only when license information was
            // returned.
            if (licenseInfo == null)
            {
                labelInfo.Text = english ? "Fail to load subscription information, please contact support team" : "授权信息加载失败，请联系客服!";
            }
            else if (!licenseInfo.IsActivated)
            {
                labelInfo.Text = english ? App.Product + ": not activated on this computer." : App.Product + "：本机未激活，请联系客服获取授权。";
            }
            else
            {
                labelInfo.Text = english ? App.Product + ": activated." : App.Product + "：已激活。";
            }
        }
    }
}
