using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using RenreVia.BimEngine.Revit.Config;
using RenreVia.BimEngine.Revit.Core.Api;
using RenreVia.BimEngine.Revit.Core.Common;
using RenreVia.BimEngine.Revit.Core.Cs;
using RenreVia.BimEngine.Revit.Core.Model;
using RenreVia.BimEngine.Revit.Helpers.Languages;
using RenreVia.BimEngine.Revit.Service;
using Obmevan.ForgeEngine.Common.Formats.Svf.Revit;
using Obmevan.Libs.License.Types;
using ResultEntity = ZenlaVia.Core.Model.ResultEntity;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using View = Autodesk.Revit.DB.View;
using TreeNode = System.Windows.Forms.TreeNode;

namespace RenreVia.BimEngine.Revit.UI
{
    /// <summary>
    /// BDIP模型轻量化：选平台上的目录、模型名称和显示样式，导出 svfzip 并新建上传任务
    /// </summary>
    public class FormExportSvfzip : Form
    {
        private readonly UIDocument _UIDocument;
        private readonly View _View;
        private readonly AppConfig _Config;
        private readonly ICollection<ElementId> _ElementIds;

        private readonly ListBox listBoxProjectInfo = new ListBox { Width = 160, Height = 240 };
        private readonly TreeView treeViewTreeMenu = new TreeView { Width = 260, Height = 240, HideSelection = false };
        private readonly TextBox textBoxModelName = new TextBox { Width = 260 };
        private readonly ComboBox cbVisualStyle = new ComboBox { Width = 260, DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly Label labelStatus = new Label { AutoSize = true };

        public FormExportSvfzip(UIDocument uiDocument, View view, AppConfig config, ICollection<ElementId> elementIds)
        {
            _UIDocument = uiDocument;
            _View = view;
            _Config = config;
            _ElementIds = elementIds;

            Text = "BDIP模型轻量化";
            StartPosition = FormStartPosition.CenterScreen;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;

            bool english = MultiLanguage.GetDefaultLanguage().Equals("English");
            cbVisualStyle.Items.Add(new VisualStyleInfo("Colored", english ? "Colored(Default)" : "着色(默认)", new Dictionary<FeatureType, bool> { { FeatureType.ExcludeTexture, true } }));
            cbVisualStyle.Items.Add(new VisualStyleInfo("Textured", english ? "Textured" : "纹理", new Dictionary<FeatureType, bool> { { FeatureType.ExcludeTexture, false } }));
            cbVisualStyle.SelectedIndex = 0;
            textBoxModelName.Text = Path.GetFileNameWithoutExtension(uiDocument?.Document?.Title ?? view?.Name ?? "");

            Button btnOK = new Button { Text = "轻量化并上传", AutoSize = true };
            btnOK.Click += btnOK_Click;
            listBoxProjectInfo.SelectedIndexChanged += (s, e) => LoadTreeMenu();

            TableLayoutPanel table = new TableLayoutPanel { ColumnCount = 2, AutoSize = true, Padding = new Padding(10) };
            table.Controls.Add(new Label { Text = "用户", AutoSize = true });
            table.Controls.Add(new Label { Text = config.Bdip?.lastname, AutoSize = true });
            table.Controls.Add(listBoxProjectInfo);
            table.Controls.Add(treeViewTreeMenu);
            table.Controls.Add(new Label { Text = "模型名称", AutoSize = true });
            table.Controls.Add(textBoxModelName);
            table.Controls.Add(new Label { Text = "显示样式", AutoSize = true });
            table.Controls.Add(cbVisualStyle);
            table.Controls.Add(btnOK);
            table.Controls.Add(labelStatus);
            Controls.Add(table);

            Load += (s, e) => LoadDataSource();
        }

        /// <summary>
        /// 云平台：用户的模型树；私有平台：用户的项目
        /// </summary>
        public void LoadDataSource()
        {
            int userId = _Config.Bdip.id;
            if (AppData.IsApiKind2Cloud)
            {
                listBoxProjectInfo.Visible = false;
                ResultEntity result = CloudBdipApi.GetOfflineAllChildTreeNodeByUserId(userId);
                List<ModelTreeEntity> nodes = result.ReadIsOk() ? JsonHelper.Deserialize<List<ModelTreeEntity>>(result.data) : null;
                treeViewTreeMenu.Nodes.Clear();
                BindModelTree(treeViewTreeMenu.Nodes, nodes);
                labelStatus.Text = result.ReadIsOk() ? "" : "模型树加载失败：" + (result.message ?? result.msg);
            }
            else
            {
                listBoxProjectInfo.Items.Clear();
                listBoxProjectInfo.DisplayMember = "name";
                listBoxProjectInfo.Items.AddRange(LoadProjects(userId, labelStatus).ToArray());
            }
        }

        private void LoadTreeMenu()
        {
            ProjectInfoEntity project = listBoxProjectInfo.SelectedItem as ProjectInfoEntity;
            treeViewTreeMenu.Nodes.Clear();
            if (project != null)
            {
                BindTreeMenu(treeViewTreeMenu.Nodes, LoadTreeMenus(_Config.Bdip.id, project.id, "", labelStatus));
            }
        }

        /// <summary>
        /// 私有平台：用户的项目
        /// </summary>
        public static List<ProjectInfoEntity> LoadProjects(int userId, Label labelStatus)
        {
            ResultEntity result = TornetixApi.GetUserProjects(userId);
            labelStatus.Text = result.ReadIsOk() ? "" : "项目加载失败：" + (result.message ?? result.msg);
            return (result.ReadIsOk() ? JsonHelper.Deserialize<List<ProjectInfoEntity>>(result.data) : null) ?? new List<ProjectInfoEntity>();
        }

        /// <summary>
        /// 私有平台：项目的目录与模型
        /// </summary>
        public static List<TreeMenuEntity> LoadTreeMenus(int userId, int projectId, string needCalculation, Label labelStatus)
        {
            ResultEntity result = TornetixApi.GetUserProjectModelTree(userId, projectId, needCalculation);
            labelStatus.Text = result.ReadIsOk() ? "" : "模型树加载失败：" + (result.message ?? result.msg);
            return result.ReadIsOk() ? JsonHelper.Deserialize<List<TreeMenuEntity>>(result.data) : null;
        }

        public static void BindTreeMenu(TreeNodeCollection nodes, List<TreeMenuEntity> menus)
        {
            foreach (TreeMenuEntity menu in menus ?? new List<TreeMenuEntity>())
            {
                TreeNodeDataEntity data = new TreeNodeDataEntity().Init(menu);
                TreeNode node = nodes.Add(menu.id + "", data.TextName);
                node.Tag = data;
                BindTreeMenu(node.Nodes, menu.subTreeMenu);
                foreach (LvmNodeEntity lvm in menu.subLvmNodes ?? new List<LvmNodeEntity>())
                {
                    TreeNodeDataEntity lvmData = new TreeNodeDataEntity().Init(lvm);
                    node.Nodes.Add("lvm" + lvm.id, lvmData.TextName).Tag = lvmData;
                }
            }
        }

        private static void BindModelTree(TreeNodeCollection nodes, List<ModelTreeEntity> modelTree)
        {
            foreach (ModelTreeEntity item in modelTree ?? new List<ModelTreeEntity>())
            {
                TreeNodeDataEntity data = new TreeNodeDataEntity().Init(item);
                TreeNode node = nodes.Add(item.id + "", data.TextName);
                node.Tag = data;
                BindModelTree(node.Nodes, item.childTreeModel);
            }
        }

        /// <summary>
        /// 依次检查授权、目录、额度或项目权限，再导出并新建上传任务
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            LicenseInfo licenseInfo = App.GetLicenseInfo(true, null);
            if (licenseInfo == null)
            {
                ShowMessage("授权信息加载失败，请联系客服!");
                return;
            }
            if (!licenseInfo.IsActivated)
            {
                LicenseForm licenseForm = new LicenseForm();
                licenseForm.StartPosition = FormStartPosition.CenterScreen;
                licenseForm.ShowLicenseInfo();
                licenseForm.ShowDialog();
                return;
            }

            TreeNodeDataEntity target = treeViewTreeMenu.SelectedNode?.Tag as TreeNodeDataEntity;
            if (target == null || target.IsModeNode)
            {
                ShowMessage("请选择目录");
                return;
            }
            string modelName = textBoxModelName.Text.Trim();
            if (string.IsNullOrEmpty(modelName))
            {
                ShowMessage("名称不能为空");
                return;
            }
            RenreViaEntity user = _Config.Bdip;
            if (AppData.IsApiKind2Cloud)
            {
                ResultEntity result = CloudBdipApi.CheckModelTrans(user.id);
                CheckModelTransEntity check = result.ReadIsOk() ? JsonHelper.Deserialize<CheckModelTransEntity>(result.data) : null;
                if (check == null || !check.isModelTrans)
                {
                    ShowMessage(check == null ? "您当前的埃币数量未知，无法进行轻量化操作" : $"您当前埃币为{check.balance}，无法进行轻量化操作");
                    return;
                }
            }
            else
            {
                ResultEntity result = TornetixApi.ModelAuthority_selectGlobalAuthority(target.Projectid, user.id, "create", "1");
                ModelAuthorityEntity authority = result.ReadIsOk() ? JsonHelper.Deserialize<ModelAuthorityEntity>(result.data) : null;
                if (authority == null || !authority.bePermit)
                {
                    ShowMessage("你无权上传模型到该项目");
                    return;
                }
            }

            using (LicenseSession licenseSession = App.CreateSession())
            {
                if (!licenseSession.IsValid)
                {
                    App.ShowLicenseDialog(this);
                    return;
                }
                VisualStyleInfo visualStyle = (VisualStyleInfo)cbVisualStyle.SelectedItem;
                List<FeatureType> features = visualStyle.Features.Where(x => x.Value).Select(x => x.Key).ToList();
                features.Add(FeatureType.GenerateModelsDb);
                features.Add(FeatureType.GenerateThumbnail);
                if (_ElementIds != null && _ElementIds.Count > 0)
                {
                    features.Add(FeatureType.OnlySelected);
                }
                string subPath = Path.Combine(user.id + "", DateTime.Now.ToString("yyyyMM"), StringUtil.BuildGuid());
                LocalModelInfoEntity info = TransModelService.Export(_UIDocument?.Document, _View, _ElementIds, features, user.LocalModelFullPath, subPath, modelName);
                ResultEntity task = TransModelService.CreateUploadTask(info, modelName, target.Projectid, target.TreeId + "", user.id, user.lastname, _UIDocument?.Document?.PathName);
                if (!task.ReadIsOk())
                {
                    ShowMessage("上传任务创建失败：" + (task.message ?? task.msg));
                    return;
                }
            }
            labelStatus.Text = "已导出，等待 RenreVia 上传";
            BrowserHelper.OpenBrowserUrl(AppData.Get_BdipServerVerifyLoginUrl(user.loginid, user.password));
        }

        private void ShowMessage(string message)
        {
            labelStatus.Text = message;
            MessageBox.Show(this, message, Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }
    }
}
