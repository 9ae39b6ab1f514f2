/*
 * Asks for a model name through two static fields on FormHelper. When shown, the text box is
 * filled from FormHelper.modelName with all of it selected. OK writes the trimmed text to
 * FormHelper.renameStr and returns OK. Cancel returns No and leaves renameStr untouched. Callers
 * set modelName before showing the dialog and read renameStr only after OK.
 */
using RenreVia.BimEngine.Navisworks.Helpers;
using RenreVia.BimEngine.Navisworks.Helpers.Languages;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Navisworks.UI
{
    /// <summary>
    /// 模型命名：以 FormHelper.modelName 为初始值，“确定”把名称写入 FormHelper.renameStr，“取消”返回 No
    /// </summary>
    internal class FormRename : Form
    {
        private readonly TextBox textBoxName;

        public FormRename()
        {
            bool english = MultiLanguage.GetDefaultLanguage() == "English";
            Text = english ? "Model name" : "模型名称";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new Size(380, 100);
            Controls.Add(new Label { Text = english ? "Name:" : "名称：", Location = new Point(12, 18), AutoSize = true });
            textBoxName = new TextBox { Name = "textBoxName", Location = new Point(70, 15), Size = new Size(296, 21) };
            Controls.Add(textBoxName);
            Button buttonOk = new Button { Name = "buttonOk", Text = english ? "OK" : "确定", Location = new Point(210, 60), Size = new Size(75, 26) };
            buttonOk.Click += buttonOk_Click;
            Controls.Add(buttonOk);
            Button buttonCancel = new Button { Name = "buttonCancel", Text = english ? "Cancel" : "取消", Location = new Point(291, 60), Size = new Size(75, 26) };
            // Cancel returns No, while closing through the title bar gives the form's default
            // Cancel result, so callers see two different results.
            buttonCancel.Click += (s, e) => { DialogResult = DialogResult.No; Close(); };
            Controls.Add(buttonCancel);
            AcceptButton = buttonOk;
            // Filling the box on Shown rather than in the constructor picks up a modelName set
            // after construction but before the dialog is displayed.
            Shown += (s, e) => { textBoxName.Text = FormHelper.modelName; textBoxName.SelectAll(); };
        }

        private void buttonOk_Click(object sender, EventArgs e)
        {
            // An empty or blank name is stored as "" and still returns OK, because no check is
            // made here.
            FormHelper.renameStr = textBoxName.Text.Trim();
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
