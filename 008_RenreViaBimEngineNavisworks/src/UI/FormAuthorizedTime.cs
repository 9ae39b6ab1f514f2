/*
 * Shows how long the logged-in organisation may run lightweight conversions and how many computers
 * it may bind. The constructor builds the layout and immediately calls LoadAuthorizedTimeInfo,
 * which queries the cloud and writes one sentence into the label. LoadAuthorizedTimeInfo can be
 * called again to refresh. InfoText reads the current sentence, and clearText empties it.
 */
using RenreVia.BimEngine.Navisworks.Core.Api;
using RenreVia.BimEngine.Navisworks.Core.Common;
using RenreVia.BimEngine.Navisworks.Helpers.Languages;
using RenreVia.BimEngine.Navisworks.Utility;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Navisworks.UI
{
    /// <summary>
    /// 云端授权期限：登陆平台机构为【?】可轻量化转换【项目数】还剩【*】天
    /// </summary>
    internal class FormAuthorizedTime : Form
    {
        private readonly Label labelInfo;

        public FormAuthorizedTime()
        {
            Text = MultiLanguage.GetDefaultLanguage() == "English" ? "Authorization" : "云端授权";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new Size(420, 130);
            labelInfo = new Label { Name = "labelInfo", Location = new Point(12, 12), Size = new Size(396, 70) };
            Controls.Add(labelInfo);
            Button buttonOk = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(333, 92), Size = new Size(75, 26) };
            Controls.Add(buttonOk);
            AcceptButton = buttonOk;
            LoadAuthorizedTimeInfo();
        }

        public string InfoText
        {
            get { return labelInfo.Text; }
        }

        public void clearText()
        {
            labelInfo.Text = string.Empty;
        }

        /// <summary>
        /// 读取当前用户的授权到期时间和绑定数
        /// </summary>
        public void LoadAuthorizedTimeInfo()
        {
            bool english = MultiLanguage.GetDefaultLanguage() == "English";
            // Without a login no request is made and the label keeps its current text, which is
            // empty the first time.
            if (AppData.RenreViaEntityInfo == null)
            {
                return;
            }
            ResultEntity result = CloudBdipApi.GetAuthorizedTimeById(AppData.RenreViaEntityInfo.id);
            // A failed response and an empty list both lead to the same "no information" text.
            List<Dictionary<string, string>> list = result.ReadIsOk() ? JsonHelper.DeserializeList<Dictionary<string, string>>(result.data) : null;
            if (list == null || list.Count == 0)
            {
                labelInfo.Text = english ? "No authorization information." : "未查询到授权信息。";
                return;
            }
            // Only the first record is used. A missing key leaves its value null, which shows as
            // empty text in the sentence.
            list[0].TryGetValue("authorizedTime", out string authorizedTime);
            list[0].TryGetValue("bindNumber", out string bindNumber);
            int days = 0;
            // Only whole dates are compared. An end date 10 days after today gives 10, a past date
            // is clamped to 0, and an unparsable value gives 0 while the raw text is still shown.
            // Parsing follows the current culture.
            if (DateTime.TryParse(authorizedTime, out DateTime end))
            {
                days = Math.Max(0, (int)(end.Date - DateTime.Now.Date).TotalDays);
            }
            labelInfo.Text = english
                ? $"{AppData.RenreViaEntityInfo.lastname}: lightweight conversion authorized until {authorizedTime} ({days} days left), {bindNumber} bound computer(s)."
                : $"登陆平台机构为【{AppData.RenreViaEntityInfo.lastname}】可轻量化转换至【{authorizedTime}】，还剩【{days}】天，可绑定【{bindNumber}】台电脑。";
        }
    }
}
