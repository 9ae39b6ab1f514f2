/*
 * Exports the quantity details from a local database file picked by the user to an Excel file,
 * uploads it to a model chosen on the platform and then triggers a synchronization, or clears a
 * model's quantities. On load the form lists the platform projects. Choosing one fills the tree
 * with that project's menus and models, and the selected tree node supplies the target model for
 * both the upload and the clean buttons. Each step reports progress or failure through
 * labelStatus, which is also handed to the FormExportSvfzip loaders.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using RenreVia.BimEngine.Revit.Config;
using RenreVia.BimEngine.Revit.Core.Api;
using RenreVia.BimEngine.Revit.Core.Model;
using ProjectDataLib;
using ResultEntity = ZenlaVia.Core.Model.ResultEntity;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using View = Autodesk.Revit.DB.View;

namespace RenreVia.BimEngine.Revit.UI
{
    /// <summary>
    /// 算量：把算量工程的算量明细导出为 Excel，上传到平台模型，并同步第三方计价；或清除模型的算量
    /// </summary>
    public class SuanLiangForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Only its Bdip.id is read, to scope the project and tree-menu lookups.
        /// </summary>
        private readonly AppConfig _Config;

        private readonly ListBox listBoxProjectInfo = new ListBox { Width = 160, Height = 240 };
        private readonly TreeView treeViewTreeMenu = new TreeView { Width = 260, Height = 240, HideSelection = false };
        private readonly TextBox textBoxDbPath = new TextBox { Width = 260 };
        private readonly Label labelStatus = new Label { AutoSize = true };

        public SuanLiangForm(UIDocument uiDocument, View view, AppConfig config, ICollection<ElementId> elementIds)
        {
            _Config = config;

            Text = "算量";
            StartPosition = FormStartPosition.CenterScreen;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;

            Button buttonBrowse = new Button { Text = "选择算量工程", AutoSize = true };
            buttonBrowse.Click += buttonBrowse_Click;
            Button buttonUpload = new Button { Text = "导出算量明细并上传", AutoSize = true };
            buttonUpload.Click += buttonUpload_Click;
            Button buttonClean = new Button { Text = "清除算量", AutoSize = true };
            buttonClean.Click += buttonClean_Click;
            listBoxProjectInfo.SelectedIndexChanged += listBoxProjectInfo_SelectedIndexChanged;

            TableLayoutPanel table = new TableLayoutPanel { ColumnCount = 2, AutoSize = true, Padding = new Padding(10) };
            table.Controls.Add(listBoxProjectInfo);
            table.Controls.Add(treeViewTreeMenu);
            table.Controls.Add(buttonBrowse);
            table.Controls.Add(textBoxDbPath);
            table.Controls.Add(buttonUpload);
            table.Controls.Add(buttonClean);
            table.Controls.Add(labelStatus);
            Controls.Add(table);

            // Projects are fetched when the form loads rather than in the constructor;
            // DisplayMember "name" makes the list show each project's name property.
            Load += (s, e) =>
            {
                listBoxProjectInfo.DisplayMember = "name";
                listBoxProjectInfo.Items.AddRange(FormExportSvfzip.LoadProjects(_Config.Bdip.id, labelStatus).ToArray());
            };
        }

        private void listBoxProjectInfo_SelectedIndexChanged(object sender, EventArgs e)
        {
            ProjectInfoEntity project = listBoxProjectInfo.SelectedItem as ProjectInfoEntity;
            // The tree is cleared first, so a deselection or a switch to another project never
            // leaves the previous project's nodes behind.
            treeViewTreeMenu.Nodes.Clear();
            if (project != null)
            {
                FormExportSvfzip.BindTreeMenu(treeViewTreeMenu.Nodes, FormExportSvfzip.LoadTreeMenus(_Config.Bdip.id, project.id, "1", labelStatus));
            }
        }

        private void buttonBrowse_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    textBoxDbPath.Text = dialog.FileName;
                }
            }
        }

        /// <summary>
        /// Returns the model behind the selected tree node, or null when nothing is selected, the
        /// node's Tag is not a TreeNodeDataEntity, or the node holds no model. On null it also
        /// writes the select-a-model prompt, so callers only need to return.
        /// </summary>
        private LvmNodeEntity SelectedLvmNode
        {
            get
            {
                LvmNodeEntity lvm = (treeViewTreeMenu.SelectedNode?.Tag as TreeNodeDataEntity)?.DataLvmNodeEntity;
                if (lvm == null)
                {
                    labelStatus.Text = "请选择模型";
                }
                return lvm;
            }
        }

        /// <summary>
        /// 导出算量明细 -> 上传到所选模型 -> 同步第三方计价
        /// </summary>
        private void buttonUpload_Click(object sender, EventArgs e)
        {
            LvmNodeEntity lvm = SelectedLvmNode;
            if (lvm == null)
            {
                return;
            }
            // Trim drops stray spaces; an empty or missing path fails File.Exists and stops here
            // before anything is exported.
            string dbPath = textBoxDbPath.Text.Trim();
            if (!File.Exists(dbPath))
            {
                labelStatus.Text = "请选择算量工程";
                return;
            }
            // The file goes to the temp folder and is named by model id, e.g. id 42 gives
            // 算量明细_42.xls, so repeated exports for the same model use the same path.
            string xlsPath = Path.Combine(Path.GetTempPath(), "算量明细_" + lvm.id + ".xls");
            if (!new DataOutput(dbPath, "").ExportSLMX(xlsPath))
            {
                labelStatus.Text = "导出算量明细失败";
                return;
            }
            // Id and version become strings by concatenation. The upload runs only after a
            // successful export, and each failure ends the chain with its own status message.
            ResultEntity result = TornetixApi.CalculationUpload(lvm.id + "", lvm.modelVersion + "", "file", Path.GetFileName(xlsPath), xlsPath);
            if (!result.ReadIsOk())
            {
                labelStatus.Text = "上传失败：" + (result.message ?? result.msg);
                return;
            }
            // Synchronization runs only when the upload succeeded, against the same model id and
            // version.
            result = TornetixApi.SdbTrunSynchro(lvm.id + "", lvm.modelVersion + "");
            labelStatus.Text = result.ReadIsOk() ? "已上传并同步：" + lvm.name : "同步失败：" + (result.message ?? result.msg);
        }

        private void buttonClean_Click(object sender, EventArgs e)
        {
            LvmNodeEntity lvm = SelectedLvmNode;
            if (lvm == null)
            {
                return;
            }
            // Clearing runs at once on the selected model, with no confirmation step.
            ResultEntity result = TornetixApi.CalculationClean(lvm.id);
            labelStatus.Text = result.ReadIsOk() ? "已清除算量：" + lvm.name : "清除失败：" + (result.message ?? result.msg);
        }
    }
}
