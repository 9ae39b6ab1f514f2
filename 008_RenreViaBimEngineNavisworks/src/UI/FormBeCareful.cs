/*
 * Builds a notice dialog telling the user that the RenreVia desktop client uploads the converted
 * model and must keep running.
 */
using RenreVia.BimEngine.Navisworks.Helpers.Languages;
using System.Drawing;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Navisworks.UI
{
    /// <summary>
    /// 注意事项
    /// </summary>
    internal class FormBeCareful : Form
    {
        public FormBeCareful()
        {
            bool english = MultiLanguage.GetDefaultLanguage() == "English";
            Text = english ? "Note" : "注意事项";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ClientSize = new Size(360, 100);
            Controls.Add(new Label
            {
                Text = english ? "The converted model is uploaded by the RenreVia desktop client; keep it running." : "轻量化后的模型由 RenreVia 桌面端上传，请保持桌面端运行。",
                Location = new Point(12, 12),
                Size = new Size(336, 40)
            });
            // When shown modally, the button closes the dialog through its DialogResult. It is not
            // set as AcceptButton, so Enter does not press it.
            Controls.Add(new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(273, 62), Size = new Size(75, 26) });
        }
    }
}
