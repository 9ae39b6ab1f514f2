using System.Windows.Forms;

namespace RenreVia.BimEngine.Revit.UI
{
    /// <summary>
    /// 关于
    /// </summary>
    public class FormAboutUs : Form
    {
        public FormAboutUs()
        {
            Text = "关于";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new System.Drawing.Size(320, 130);

            Label labelInfo = new Label
            {
                Dock = DockStyle.Fill,
                TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
                Text = "RenreVia BIM Revit 插件\r\n版本 " + Properties.Settings.Default.AppVersion + "\r\nCopyright © RenreVia"
            };
            Button buttonOk = new Button { Text = "确定", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(labelInfo);
            Controls.Add(buttonOk);
            AcceptButton = buttonOk;
        }
    }
}
