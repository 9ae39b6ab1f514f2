/*
 * Builds a fixed-size About dialog showing the product name and the version from
 * Settings.Default.AppVersion. The language is chosen once, when the dialog is constructed.
 */
using RenreVia.BimEngine.Navisworks.Helpers.Languages;
using RenreVia.BimEngine.Navisworks.Properties;
using System.Drawing;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Navisworks.UI
{
    /// <summary>
    /// 关于
    /// </summary>
    internal class FormAboutUs : Form
    {
        public FormAboutUs()
        {
            bool english = MultiLanguage.GetDefaultLanguage() == "English";
            Text = english ? "About" : "关于我们";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new Size(360, 110);
            Controls.Add(new Label
            {
                Name = "labelInfo",
                Text = (english ? "BDIP model lightweight for Navisworks" : "BDIP模型轻量化 Navisworks 插件") + "\r\n" + (english ? "Version " : "版本 ") + Settings.Default.AppVersion,
                Location = new Point(12, 12),
                Size = new Size(336, 50)
            });
            // Because of its DialogResult, the button closes the dialog when it is shown modally,
            // with no click handler needed. AcceptButton makes Enter press it.
            Button buttonOk = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(273, 72), Size = new Size(75, 26) };
            Controls.Add(buttonOk);
            AcceptButton = buttonOk;
        }
    }
}
