/*
 * Dialog for exporting the active Navisworks document to an svfzip package and registering the
 * result as an upload task on a server-side project or model tree. The config constructor builds
 * the export options and visual styles. Load restores saved settings through InitUI, adjusts the
 * layout for cloud or project mode, and fills the project list or tree through LoadDataSource.
 * Tree selection fills the Selected* properties that the id getters turn into upload targets.
 * Right-click state is recorded by BuildContextMenu, then used by SwitchModelTree and the submit
 * handler to create or rename directories. btnOK_Click runs licence and permission checks, asks
 * for a model name, fixes the feature set, runs StartExport under a progress dialog, zips the
 * output and creates the upload task. TreeNodeData and TreeMenuNodes share one key per tree node
 * (its Name), so a refresh can find and update nodes that already exist.
 */
using Autodesk.Navisworks.Api;
using RenreVia.BimEngine.Navisworks.Config;
using RenreVia.BimEngine.Navisworks.Constant;
using RenreVia.BimEngine.Navisworks.Core;
using RenreVia.BimEngine.Navisworks.Core.Api;
using RenreVia.BimEngine.Navisworks.Core.Cs;
using RenreVia.BimEngine.Navisworks.Core.Model;
using RenreVia.BimEngine.Navisworks.Core.Common;
using RenreVia.BimEngine.Navisworks.Helpers;
using RenreVia.BimEngine.Navisworks.Helpers.Languages;
using RenreVia.BimEngine.Navisworks.TransModel;
using RenreVia.BimEngine.Navisworks.Utility;
using Obmevan.ForgeEngine.Common.Formats.Svf.Navisworks;
using Obmevan.ForgeEngine.Navisworks;
using Obmevan.Libs.License.Types;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Navisworks.UI
{
    internal partial class FormExportSvfzip : Form
    {
        /// <summary>
        /// Only the AppConfig constructor assigns this, and Load, InitUI and btnOK all read it, so
        /// the form must be built through that constructor.
        /// </summary>
        private readonly AppConfig _Config;

        /// <summary>
        /// Every export option the form knows about. InitUI, the chosen visual style and btnOK
        /// change Selected through ChangeSelected, which always receives this whole list. btnOK
        /// turns the entries that are both selected and enabled into the feature set handed to
        /// StartExport.
        /// </summary>
        private readonly List<FeatureInfo> _Features;

        /// <summary>
        /// Two entries, Colored and Textured. Each one maps a FeatureType to the Selected value it
        /// forces: Colored sets ExcludeTexture to true and Textured sets it to false.
        /// </summary>
        private readonly List<VisualStyleInfo> _VisualStyles;

        /// <summary>
        /// Used by InitUI when the saved VisualStyle key matches no entry, for example when it is
        /// null on first run.
        /// </summary>
        private readonly VisualStyleInfo _VisualStyleDefault;

        /// <summary>
        /// 执行轻量化的耗时
        /// </summary>
        public TimeSpan ExportDuration { get; private set; }

        /// <summary>
        /// 当前右击的节点
        /// </summary>
        private TreeNode RightClickTreeNode { get; set; }

        /// <summary>
        /// 当前鼠标右击的节点对应的数据
        /// </summary>
        private object RightClickTreeNodeData { get; set; }

        /// <summary>
        /// 当前鼠标右击的节点对应的数据实体
        /// </summary>
        private TreeNodeDataEntity RightClickTreeNodeDataEntity { get; set; }
        /// <summary>
        /// 当前变更模型树的操作方式
        /// </summary>
        private ConstantDefine.ModelTreeEditKind CurrentModelTreeEditKind { get; set; }

        /// <summary>
        /// value 更多情况时当目录管理使用
        /// </summary>
        private Dictionary<String, Object> treeNodeData = null;
        /// <summary>
        /// Maps a tree node's Name to the entity behind it: a TreeMenuEntity, LvmNodeEntity or
        /// ModelTreeEntity. Keys look like "treeid:12" for directories and model-tree nodes, and
        /// "treeid:12-lvmid:7" for leaves. Assigning null, as ClearCache does, makes the next read
        /// create an empty dictionary.
        /// </summary>
        public Dictionary<String, Object> TreeNodeData
        {
            // Lazy creation means callers never see null, even right after ClearCache.
            get { if (treeNodeData == null) treeNodeData = new Dictionary<String, Object>(); return treeNodeData; }
            set { treeNodeData = value; }
        }

        /// <summary>
        /// key treeid构成
        /// value treeMenuTreeView的节点
        /// </summary>
        private Dictionary<String, TreeNode> treeMenuNodes = null;
        /// <summary>
        /// Uses the same keys as TreeNodeData, but maps to the TreeNode objects themselves.
        /// BuildTreeNode and BuildTreeEndNode look nodes up here first, so reloading without a
        /// cache clear updates the existing TreeNodes instead of creating second copies.
        /// </summary>
        public Dictionary<String, TreeNode> TreeMenuNodes
        {
            get { if (treeMenuNodes == null) treeMenuNodes = new Dictionary<String, TreeNode>(); return treeMenuNodes; }
            set { treeMenuNodes = value; }
        }

        /// <summary>
        /// 当前点击鼠标的项目信息
        /// </summary>
        private ProjectInfoEntity SelectedProjectInfo { get; set; }
        /// <summary>
        /// 当前选中树节点目录
        /// </summary>
        public TreeMenuEntity SelectedTreeMenu { get; set; }
        /// <summary>
        /// 当前选中叶子节点菜单
        /// </summary>
        public LvmNodeEntity SelectedLvmNode { get; set; }
        /// <summary>
        /// 当前选中模型树菜单
        /// </summary>
        public ModelTreeEntity SelectedModelTreeNode { get; set; }

        /// <summary>
        /// 上传到项目的 projectid
        /// </summary>
        public string SelectedProjectid
        {
            // btnOK treats an empty result as "no project chosen" and stops there in project mode.
            get
            {
                if (SelectedProjectInfo != null)
                {
                    // Appending "" turns the numeric id into its string form.
                    return SelectedProjectInfo.id + "";
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// 上传到项目的 treeId
        /// 此值只有在 选中怕目录时有意义
        /// </summary>
        public string SelectedTreeid
        {
            // A directory selection gives its own id, and a leaf selection gives the treeid of its
            // parent directory. The directory is checked first, although AfterSelect sets at most
            // one of the two from any single node.
            get
            {
                if (SelectedTreeMenu != null)
                {
                    return SelectedTreeMenu.id + "";
                }
                else if (SelectedLvmNode != null)
                {
                    return SelectedLvmNode.treeid;
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// 上传到项目的 lvmid
        /// 此值只有在 选中子目录时有意义
        /// </summary>
        public string SelectedLvmid
        {
            // Only a leaf selection has an lvmid, so directory or empty selections give an empty
            // string.
            get
            {
                if (SelectedLvmNode != null)
                {
                    return SelectedLvmNode.id + "";
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// 当前选中模型树节点的 id
        /// </summary>
        public string SelectedModelTreeNodeId
        {
            // In cloud mode btnOK stops with the select-directory message while this is empty.
            get
            {
                if (SelectedModelTreeNode != null)
                {
                    return SelectedModelTreeNode.id + "";
                }
                return string.Empty;
            }
        }
        /// <summary>
        /// Filled from FormHelper.maxAuthority just before export and passed to
        /// CreateLvmUploadTask.
        /// </summary>
        public int initPerm = 0;

        #region 构造
        /// <summary>
        /// Builds all controls and sets the window title; the feature lists stay null until the
        /// AppConfig constructor runs.
        /// </summary>
        public FormExportSvfzip()
        {
            InitializeComponent();
            this.Text = "BDIP模型轻量化";
            

        }

        private void FormExportSvfzip_FormClosing(object sender, FormClosingEventArgs e)
        {
        }

        /// <summary>
        /// Chains to the parameterless constructor first, so cbVisualStyle exists before its items
        /// are filled below.
        /// </summary>
        public FormExportSvfzip(AppConfig config)
            : this()
        {

            _Config = config;
            
          

            // Labels for the two visual styles are chosen by language. Any language other than
            // Chinese or English leaves them empty, so the Colored display name becomes "()"
            // instead of, for example, "Colored(Default)".
            string LangauageStr = MultiLanguage.GetDefaultLanguage();
            string ColoredNormal = "";
            string ColoredDefault = "";
            string ColoredTexture = "";

            if (LangauageStr.Equals("Chinese"))
            {
                ColoredNormal = "着色";
                ColoredDefault = "默认";
                ColoredTexture = "纹理";
            }
            if (LangauageStr.Equals("English"))
            {
                ColoredNormal = "Colored";
                ColoredDefault = "Default";
                ColoredTexture = "Textured";
            }

            // The order here is the order in which the options sit in the list. Entries are later
            // found by Type, so each FeatureType should appear only once.
            _Features = new List<FeatureInfo>
            {
                new FeatureInfo(FeatureType.ExcludeProperties,  Strings.FeatureNameExcludeProperties,  Strings.FeatureDescriptionExcludeProperties, true,  true),
                new FeatureInfo(FeatureType.ExcludeTexture,     Strings.FeatureNameExcludeTexture,  Strings.FeatureDescriptionExcludeTexture, true, false),
                new FeatureInfo(FeatureType.ExcludeLines,       Strings.FeatureNameExcludeLines,    Strings.FeatureDescriptionExcludeLines, true, true ),
                new FeatureInfo(FeatureType.ExcludePoints,      Strings.FeatureNameExcludePoints,   Strings.FeatureDescriptionExcludePoints, true, false ),
                new FeatureInfo(FeatureType.ExcludeUnselected,  Strings.FeatureNameOnlySelected,  Strings.FeatureDescriptionOnlySelected, true, true ),
                new FeatureInfo(FeatureType.GenerateElementData,Strings.FeatureNameGenerateElementData, Strings.FeatureDescriptionGenerateElementData, true, true ),
                new FeatureInfo(FeatureType.GenerateModelsDb,Strings.FeatureNameGenerateModelsDb, Strings.FeatureDescriptionGenerateModelsDb, true, true ),
                new FeatureInfo(FeatureType.GenerateThumbnail,Strings.FeatureNameGenerateThumbnail, Strings.FeatureDescriptionGenerateThumbnail, true, true ),

            };


            _VisualStyles = new List<VisualStyleInfo>();
            // Colored is stored under the key "Colored". Its display name joins the normal and
            // default labels, for example "着色(默认)".
            _VisualStyles.Add(new VisualStyleInfo("Colored", ColoredNormal + "(" + ColoredDefault+ ")", new Dictionary<FeatureType, bool>
            {
                {FeatureType.ExcludeTexture, true},
            }));
            _VisualStyles.Add(new VisualStyleInfo("Textured", ColoredTexture, new Dictionary<FeatureType, bool>
            {
                {FeatureType.ExcludeTexture, false},
            }));

            // First cannot throw here, because an entry with the "Colored" key is added just
            // above.
            _VisualStyleDefault = _VisualStyles.First(x => x.Key == "Colored");

            // The combo holds the VisualStyleInfo objects themselves. That lets btnOK cast
            // SelectedItem back to VisualStyleInfo, and lets InitUI select an entry by assigning
            // the same instance.
            cbVisualStyle.Items.Clear();
            cbVisualStyle.Items.AddRange(_VisualStyles.Select(x => (object)x).ToArray());

        }
        #endregion

        #region 操作
        /// <summary>
        /// Swaps in an alternate icon for two specific BdipCode values, applies language resources,
        /// restores saved options, adapts the layout to the API mode and then loads the project
        /// list or tree.
        /// </summary>
        private void FormExport_Load(object sender, EventArgs e)
        {
            if (AppData.BdipCode == "RenroRo" || AppData.BdipCode == "RenroRoAsia")
            {
                this.Icon = new Icon(Constant.ImageDefine.HKLogoIcon);
            }
            MultiLanguage.LoadLanguage(this);

            AppLocalConfig localConfig = _Config.Local;

            labelUserInfo.Text = _Config.Bdip.lastname;

            // InitUI has to run before any export so that the saved feature choices and visual
            // style are already applied to _Features and the combo box.
            InitUI(); /* 需要在转换前将历史的基本设置缓存加载到form中*/
            // Cloud mode has no project list, so those controls are hidden and the directory
            // label, text box and tree are moved and widened into the freed space. Both branches
            // hide and disable the update and extend radio buttons. Later selection changes only
            // toggle their Enabled state, so they stay out of view.
            if (AppData.IsApiKind2Cloud)
            {
                this.radioButtonModelUpdate2.Visible = false;
                this.radioButtonModelExtend3.Visible = false;
                this.radioButtonModelUpdate2.Enabled = false;
                this.radioButtonModelExtend3.Enabled = false;
                labelProject.Visible = false;
                textBoxProjectid.Visible = false;
                listBoxProjectInfo.Visible = false;
                // Fixed pixel positions place the directory row where the project row used to be.
                labelMenu.Location = new System.Drawing.Point(14, 65);
                textBoxTreeid.Location = new System.Drawing.Point(106, 62);
                textBoxTreeid.Size = new System.Drawing.Size(726, 62);
                treeViewTreeMenu.Location = new System.Drawing.Point(21, treeViewTreeMenu.Location.Y);
                treeViewTreeMenu.Size = new System.Drawing.Size(811, treeViewTreeMenu.Size.Height);
                btn_authorizedTime.Visible = true;
            }
            else
            {
                radioButtonModelCreate1.Checked = true;
                this.radioButtonModelUpdate2.Visible = false;
                this.radioButtonModelExtend3.Visible = false;
                this.radioButtonModelUpdate2.Enabled = false;
                this.radioButtonModelExtend3.Enabled = false;
                btn_authorizedTime.Visible = false;
            }

            // Runs last, after the mode-specific layout is set, because it fills the controls that
            // layout just arranged.
            LoadDataSource();
        }

        /// <summary>
        /// The second column takes the rest of the client width. For example, a 500-pixel client
        /// area with a 150-pixel first column gives a 350-pixel second column.
        /// </summary>
        private void lvFeatures_SizeChanged(object sender, EventArgs e)
        {
            lvFeatures.Columns[1].Width = lvFeatures.ClientSize.Width - lvFeatures.Columns[0].Width;
        }

        /// <summary>
        /// 加载数据源
        /// </summary>
        public void LoadDataSource()
        {
            // Cloud mode loads the user's model tree directly; project mode loads the project
            // list, and each project's tree follows from its selection.
            if(AppData.IsApiKind2Cloud)
            {
                LoadUserModelTree();
            }
            else
            {
                LoadProjectInfo();
            }
        }

        /// <summary>
        /// 刷新模型树
        /// </summary>
        public void RefreshTreeMenuDataSource()
        {
            // Reloads without clearing the caches, so existing TreeNodes are updated in place. In
            // project mode nothing happens until a project is selected.
            if (AppData.IsApiKind2Cloud)
            {
                LoadUserModelTree(false);
            }
            else
            {
                if (SelectedProjectInfo != null)
                {
                    LoadTreeMenu(SelectedProjectInfo.id, false);
                }
            }
        }

        /// <summary>
        /// 加载当前用户所在的项目信息
        /// </summary>
        public void LoadProjectInfo()
        {
            // When the request fails, listData stays null and the list box is bound to nothing, so
            // no project can be chosen.
            int userId = _Config.Bdip.id;
            ResultEntity result = null;
            result = BdipApi.GetUserProjects(userId);
            List<ProjectInfoEntity> listData = null;
            if (result.ReadIsOk())
            {
                
                listData = JsonHelper.Deserialize<List<ProjectInfoEntity>>(result.data);
            }
            // DisplayMember and ValueMember name the ProjectInfoEntity properties "name" and "id",
            // the same ones read in SelectedIndexChanged.
            listBoxProjectInfo.DataSource = listData;
            listBoxProjectInfo.DisplayMember = "name";
            listBoxProjectInfo.ValueMember = "id";
        }

        /// <summary>
        /// 用户选中项目后触发
        /// </summary>
        private void listBoxProjectInfo_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Choosing a project clears the tree caches and loads that project's directories from
            // scratch, then shows the project name in the read-only box.
            SelectedProjectInfo = listBoxProjectInfo.SelectedItem as ProjectInfoEntity;
            if (SelectedProjectInfo != null)
            {
                LoadTreeMenu(SelectedProjectInfo.id, true);
                textBoxProjectid.Text = SelectedProjectInfo.name;
            }
        }

        /// <summary>
        /// 修改选中树节点的变更内容、菜单信息等
        /// </summary>
        private void treeViewTreeMenu_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // The selected node's Name is the key into TreeNodeData. A node without data, or no
            // node at all, resets the upload mode to create.
            string sKey = treeViewTreeMenu.SelectedNode == null ? string.Empty : treeViewTreeMenu.SelectedNode.Name;
            object nodeData = TreeNodeData.ContainsKey(sKey) ? TreeNodeData[sKey] : null;
            if (nodeData == null)
            {
                textBoxTreeid.Text = "";
                radioButtonModelCreate1.Checked = true;
                this.radioButtonModelUpdate2.Enabled = false;
                this.radioButtonModelExtend3.Enabled = false;
                textBoxTreeNodeName.Text = "";
            }
            else
            {
                // In cloud mode ReadIsModeNode separates model nodes from directories. Only model
                // nodes can take the update or extend modes, and a directory forces create.
                if (AppData.IsApiKind2Cloud)
                {
                    SelectedModelTreeNode = nodeData as ModelTreeEntity;
                    if (SelectedModelTreeNode!=null)
                    {
                        if (!SelectedModelTreeNode.ReadIsModeNode())
                        {
                            radioButtonModelCreate1.Checked = true;
                            this.radioButtonModelUpdate2.Enabled = false;
                            this.radioButtonModelExtend3.Enabled = false;
                        }
                        else
                        {
                            this.radioButtonModelUpdate2.Enabled = true;
                            this.radioButtonModelExtend3.Enabled = true;
                        }
                    }
                }
                else
                {
                    // Both casts run on the same object, so a directory sets SelectedTreeMenu and
                    // clears SelectedLvmNode, and a leaf does the reverse. This keeps
                    // SelectedTreeid and SelectedLvmid consistent with the current node.
                    SelectedTreeMenu = nodeData as TreeMenuEntity;
                    SelectedLvmNode = nodeData as LvmNodeEntity;
                    if (SelectedTreeMenu != null)
                    {
                        radioButtonModelCreate1.Checked = true;
                        this.radioButtonModelUpdate2.Enabled = false;
                        this.radioButtonModelExtend3.Enabled = false;
                    }
                    if (SelectedLvmNode != null)
                    {
                        this.radioButtonModelUpdate2.Enabled = true;
                        this.radioButtonModelExtend3.Enabled = true;
                    }
                }
            }
            // The box shows the node's visible text, which is the bracketed name for directories.
            textBoxTreeid.Text = treeViewTreeMenu.SelectedNode.Text;
        }

        /// <summary>
        /// 选中了统一节点、未选中也进行相关操作
        /// 添加到根目录
        /// 添加到子目录
        /// 编辑目录名称
        /// </summary>
        private void treeViewTreeMenu_MouseDown(object sender, MouseEventArgs e)
        {
            // A right click first moves the selection to the node under the pointer. GetNodeAt
            // gives null over blank space, which clears the selection, and the menu is then built
            // for that blank area.
            if (e.Button == MouseButtons.Right)
            {
                // Select the node at the mouse position.
                Point point = new Point(e.X, e.Y);
                TreeNode findTreeNode = treeViewTreeMenu.GetNodeAt(point);
                if (findTreeNode != null)
                {
                    treeViewTreeMenu.SelectedNode = findTreeNode;
                    BuildContextMenu(treeViewTreeMenu, point, findTreeNode);
                }
                else
                {
                    treeViewTreeMenu.SelectedNode = findTreeNode;
                    BuildContextMenu(treeViewTreeMenu, point, findTreeNode);
                }


            }
        }

        /// <summary>
        /// 构造菜单
        /// </summary>
        private void BuildContextMenu(Control control, Point point, TreeNode currentNode)
        {
            // Records the right-clicked node, its data and its wrapper entity for SwitchModelTree
            // and the submit handler. It then rebuilds the menu: blank space offers root creation,
            // and a non-model node offers subdirectory creation and renaming. The menu appears
            // only when at least one item was added.
            String LangauageStr = MultiLanguage.GetDefaultLanguage();
            String mianmneStr = "";
            String zimianmStr = "";
            String globalStr = "";
            if (LangauageStr.Equals("Chinese"))
            {
                mianmneStr = "创建根目录";
                zimianmStr = "创建子目录";
                globalStr = "编辑目录";
            }
            if (LangauageStr.Equals("English"))
            {
                mianmneStr = "Create root directory";
                zimianmStr = "create subdirectory";
                globalStr = "Edit directory";
            }
            // Stored here so that the menu-item handlers act on the node that was right-clicked,
            // even if the tree selection changes before the edit is submitted.
            RightClickTreeNode = currentNode;
            string sKey = currentNode == null ? string.Empty : currentNode.Name;
            RightClickTreeNodeData = TreeNodeData.ContainsKey(sKey) ? TreeNodeData[sKey] : null;
            RightClickTreeNodeDataEntity = new TreeNodeDataEntity().Init(RightClickTreeNodeData);

            bool hasContextMenu = false;
            ToolStripItem toolStripItem = null;
            // Items are recreated on every right click, which also drops the Click handlers
            // attached to the old items.
            contextMenuStrip1.Items.Clear();
            //currentNode = null 相当右键空白处
            if (currentNode == null)
            {
                toolStripItem = contextMenuStrip1.Items.Add(mianmneStr, null);
                toolStripItem.Click += ToolStripItem1_Click;
                hasContextMenu = true;
            }
            //如果当前选中项不为空且不为模型树
            if (RightClickTreeNodeDataEntity != null && !RightClickTreeNodeDataEntity.IsModeNode)
            {
                toolStripItem = contextMenuStrip1.Items.Add(zimianmStr, null);
                toolStripItem.Click += ToolStripItem2_Click;
                toolStripItem = contextMenuStrip1.Items.Add(globalStr, null);
                toolStripItem.Click += ToolStripItem3_Click;
                hasContextMenu = true;
            }

            if(hasContextMenu)
                contextMenuStrip1.Show(control, point);

        }

        /// <summary>
        /// 随着程序设定使用语言变更文本
        /// </summary>
        public void changeLanguages() {

            // Sets the captions of the directory edit panel; the menu handlers call it right after
            // SwitchModelTree opens that panel.
            String LangauageStr = MultiLanguage.GetDefaultLanguage();

            if (LangauageStr.Equals("Chinese"))
            {
               
                buttonSubmitTreeNodeModify.Text = "保存";
                buttonCancelTreeNodeModify.Text = "取消";
                label3.Text = "目录名:";

            }
            if (LangauageStr.Equals("English"))
            {
                
                buttonSubmitTreeNodeModify.Text = "Save";
                buttonCancelTreeNodeModify.Text = "Cancel";
                label3.Text = "Directory name:";

            }
        }
        /// <summary>
        /// 创建根目录
        /// </summary>
        private void ToolStripItem1_Click(object sender, EventArgs e)
        {
            // Opens the edit panel in root-creation mode.
            SwitchModelTree(ConstantDefine.ModelTreeEditKind.创建根目录);
            changeLanguages();
        }
        /// <summary>
        /// 创建子目录
        /// </summary>
        private void ToolStripItem2_Click(object sender, EventArgs e)
        {

            // Opens the edit panel in subdirectory mode under the right-clicked directory.
            SwitchModelTree(ConstantDefine.ModelTreeEditKind.创建子目录);
            changeLanguages();
        }
        /// <summary>
        /// 编辑目录名称
        /// </summary>
        private void ToolStripItem3_Click(object sender, EventArgs e)
        {

            // Opens the edit panel to rename the right-clicked directory.
            SwitchModelTree(ConstantDefine.ModelTreeEditKind.编辑目录);
            changeLanguages();
        }

        /// <summary>
        /// 变更模型树
        /// </summary>
        /// <param name="modelTreeEditKind"></param>
        private void SwitchModelTree(ConstantDefine.ModelTreeEditKind modelTreeEditKind)
        {
            // Acts only when the right-clicked entity is missing or is not a model node, so model
            // nodes never open the panel. The edit kind stored here decides which API call the
            // submit button makes. Create modes prefill "新建目录", rename prefills the current name,
            // and every opening mode also hides the option group.
            String LangauageStr = MultiLanguage.GetDefaultLanguage();
            String mianmneStr = "";
            String zimianmStr = "";
            String globalStr = "";
            if (LangauageStr.Equals("Chinese"))
            {
                mianmneStr = "创建根目录";
                zimianmStr = "创建子目录";
                globalStr = "编辑目录";
            }
            if (LangauageStr.Equals("English"))
            {
                mianmneStr = "Create root directory";
                zimianmStr = "create subdirectory";
                globalStr = "Edit directory";
            }
            if (RightClickTreeNodeDataEntity == null || !RightClickTreeNodeDataEntity.IsModeNode)
            {
                // Stored before the switch so that the submit handler sees the same kind the panel
                // was opened with.
                CurrentModelTreeEditKind = modelTreeEditKind;
                switch (modelTreeEditKind)
                {
                    case ConstantDefine.ModelTreeEditKind.创建根目录:
                        groupBoxModelTree.Visible = true;
                        groupBoxModelTree.Text = mianmneStr;
                        this.textBoxTreeNodeName.Text = "新建目录";
                        //缩小页面查询因页面空间窄list消失、上传目录树空指针
                        showOrHideSetting(false);
                        break;
                    case ConstantDefine.ModelTreeEditKind.创建子目录:
                        groupBoxModelTree.Visible = true;
                        groupBoxModelTree.Text = zimianmStr;
                        this.textBoxTreeNodeName.Text = "新建目录";
                        showOrHideSetting(false);
                        break;
                    case ConstantDefine.ModelTreeEditKind.编辑目录:
                        groupBoxModelTree.Visible = true;
                        groupBoxModelTree.Text = globalStr;
                        this.textBoxTreeNodeName.Text = RightClickTreeNodeDataEntity == null ? string.Empty : RightClickTreeNodeDataEntity.TextName;
                        showOrHideSetting(false);
                        break;
                    default:
                        groupBoxModelTree.Visible = false;
                        break;
                }
                // Shows the right-clicked node's name as the target of the edit, or nothing for
                // blank space.
                this.textBoxSelectedTreeNodeName.Text = RightClickTreeNodeDataEntity == null ? string.Empty : RightClickTreeNodeDataEntity.TextName;
            }
        }

        /// <summary>
        /// 提交对树节点的变更
        /// </summary>
        private void buttonSubmitTreeNodeModify_Click(object sender, EventArgs e)
        {
            // A blank name shows a message and returns with focus on the name box. Otherwise it
            // calls the API matching the stored edit kind and mode, and only on success reloads
            // the tree and closes the panel, so a failed call leaves the panel open for another
            // try.
            String LangauageStr = MultiLanguage.GetDefaultLanguage();
            String showMessgeStr = "";

            if (LangauageStr.Equals("Chinese"))
            {
                showMessgeStr = "目录不能为空!";
            }
            if (LangauageStr.Equals("English"))
            {
                showMessgeStr = "Name cannot be blank！";
            }

            if (string.IsNullOrEmpty(this.textBoxTreeNodeName.Text))
            {
                FormHelper.ShowMessageBox(this,showMessgeStr);
                this.textBoxTreeNodeName.Focus();
                return;
            }
            string sText = this.textBoxTreeNodeName.Text;
            // The parent or target directory id is taken from the right-clicked entity and is 0
            // when nothing was right-clicked.
            long treeid = RightClickTreeNodeDataEntity == null ? 0 : RightClickTreeNodeDataEntity.TreeId;
            string projectid = SelectedProjectid;

            ResultEntity result = null;
            switch (CurrentModelTreeEditKind)
            {
                case ConstantDefine.ModelTreeEditKind.创建根目录:
                    if (AppData.IsApiKind2Cloud)
                    {
                        // Cloud mode uses the same call for root and subdirectory creation. The
                        // parent is the treeid read above, which is 0 after a right click on blank
                        // space with no entity.
                        result = CloudBdipApi.CreateNewTreeNode(sText, AppData.RenreViaEntityInfo.id, AppData.RenreViaEntityInfo.lastname, treeid, 0);
                    }
                    else
                    {
                        // In project mode a root directory gets an empty parent id, while a
                        // subdirectory below passes treeid as a string.
                        result = BdipApi.AddTreeMenu(sText, projectid, AppData.RenreViaEntityInfo.id, AppData.RenreViaEntityInfo.lastname, "", "");
                    }
                    break;
                case ConstantDefine.ModelTreeEditKind.创建子目录:
                    if (AppData.IsApiKind2Cloud)
                    {
                        result = CloudBdipApi.CreateNewTreeNode(sText, AppData.RenreViaEntityInfo.id, AppData.RenreViaEntityInfo.lastname, treeid, 0);
                    }
                    else
                    {
                        result = BdipApi.AddTreeMenu(sText, projectid, AppData.RenreViaEntityInfo.id, AppData.RenreViaEntityInfo.lastname, treeid + "", "");
                    }
                    break;
                case ConstantDefine.ModelTreeEditKind.编辑目录:
                    if (AppData.IsApiKind2Cloud)
                    {
                        // Renaming sends the directory id with the new text.
                        result = CloudBdipApi.UpdateModelTree(treeid, sText);
                    }
                    else
                    {
                        result = BdipApi.EditTree(treeid, sText, true);
                    }
                    break;
                default:
                    break;
            }

            // result stays null for an edit kind with no matching case, and then nothing changes.
            if (result != null && result.ReadIsOk())
            {
                RefreshTreeMenuDataSource();
                this.groupBoxModelTree.Visible = false;
            }

        }

        /// <summary>
        /// 取消对树节点的变更
        /// </summary>
        private void buttonCancelTreeNodeModify_Click(object sender, EventArgs e)
        {
            // Hides the panel only; the stored edit kind and right-click state remain until the
            // next right click.
            this.groupBoxModelTree.Visible = false;
        }

        /// <summary>
        /// Dropping both dictionaries forces the next build to create fresh TreeNodes. Selected
        /// directory, leaf and model node are cleared, but SelectedProjectInfo is kept, so the
        /// project choice survives.
        /// </summary>
        private void ClearCache()
        {
            TreeNodeData = null;
            TreeMenuNodes = null;
            SelectedTreeMenu = null;
            SelectedLvmNode = null;
            SelectedModelTreeNode = null;
            treeViewTreeMenu.Nodes.Clear();
        }

        /// <summary>
        /// 根据项目加载目录树
        /// </summary>
        /// <param name="projectid"></param>
        public void LoadTreeMenu(int projectid,bool clearCache=true)
        {
            // clearCache is true when switching projects, so the previous project's nodes
            // disappear. It is false on refresh, so existing TreeNodes are updated in place and
            // new ones attached.
            if(clearCache)ClearCache();
            int userId = _Config.Bdip.id;
            ResultEntity result = null;
            result = BdipApi.GetUserProjectModelTree(userId, projectid);

            List<TreeMenuEntity> treeMenu = null;
            if (result.ReadIsOk())
            {
                treeMenu = JsonHelper.Deserialize<List<TreeMenuEntity>>(result.data);
            }

            // On a failed request treeMenu is null and BindTreeMenu adds nothing.
            BindTreeMenu(treeMenu, null);
        }

        /// <summary>
        /// Adds top-level nodes only when the tree has no root with the same Name. After a refresh,
        /// BuildTreeNode returns the reused node that is already a root, so it is not added twice.
        /// </summary>
        private void BindTreeMenu(List<TreeMenuEntity> treeMenuList, List<ModelTreeEntity> modelTreeList)
        {
            if (treeMenuList != null)
            {
                foreach (TreeMenuEntity treeMenu in treeMenuList)
                {
                    TreeNode treeNode = BuildTreeNode(treeMenu, null, null);
                    if (treeNode != null && !treeViewTreeMenu.Nodes.ContainsKey(treeNode.Name)) treeViewTreeMenu.Nodes.Add(treeNode);
                }
            }
            if (modelTreeList != null)
            {
                foreach (ModelTreeEntity treeMenu in modelTreeList)
                {
                    TreeNode treeNode = BuildTreeNode(null, treeMenu, null);
                    if (treeNode != null && !treeViewTreeMenu.Nodes.ContainsKey(treeNode.Name)) treeViewTreeMenu.Nodes.Add(treeNode);
                }
            }

        }

        /// <summary>
        /// Builds or updates one node and recurses into its children. A directory with id 12 named
        /// "A" gets the key "treeid:12" and the text "[A]". In cloud mode model nodes show their
        /// plain name, while directories get brackets. Each call upserts into both dictionaries and
        /// attaches to the parent only when no child with that Name exists yet.
        /// </summary>
        private TreeNode BuildTreeNode(TreeMenuEntity treeMenu, ModelTreeEntity modelTreeEntity, TreeNode parentNode)
        {
            string sKey = null;
            String sText = null;
            TreeNode treeNode = null;
            if (treeMenu != null)
            {
                sKey = "treeid:" + treeMenu.id + "";
                sText = "[" + treeMenu.name + "]";
                // The stored entity is replaced with the latest response, so selection and
                // right-click handlers read current names and ids.
                if (TreeNodeData.ContainsKey(sKey))
                {
                    TreeNodeData[sKey] = treeMenu;
                }
                else
                {
                    TreeNodeData.Add(sKey, treeMenu);
                }
                // Reusing the cached TreeNode keeps the same object in the tree view, and only its
                // text is refreshed.
                if (TreeMenuNodes.ContainsKey(sKey))
                {
                    treeNode = TreeMenuNodes[sKey];
                    treeNode.Name = sKey;
                    treeNode.Text = sText;
                }
                else
                {
                    treeNode = new TreeNode();
                    treeNode.Name = sKey;
                    treeNode.Text = sText;
                    TreeMenuNodes.Add(sKey, treeNode);
                }
                if (parentNode != null)
                {
                    if (!parentNode.Nodes.ContainsKey(treeNode.Name)) parentNode.Nodes.Add(treeNode);
                }
                if (treeViewTreeMenu.SelectedNode != null && treeViewTreeMenu.SelectedNode.Name == treeNode.Name)
                {
                    //解决选中节点标识驼背阴影问题
                    treeViewTreeMenu.SelectedNode = null;
                    treeViewTreeMenu.SelectedNode = treeNode;
                }
                // Subdirectories are attached before leaves, so newly added nodes show under a
                // directory with child directories first and models after.
                if (treeMenu.subTreeMenu != null && treeMenu.subTreeMenu.Count > 0)
                {
                    foreach (TreeMenuEntity treeMenuSub in treeMenu.subTreeMenu)
                    {
                        BuildTreeNode(treeMenuSub, null, treeNode);
                    }
                }
                if (treeMenu.subLvmNodes != null && treeMenu.subLvmNodes.Count > 0)
                {
                    foreach (LvmNodeEntity lvmNode in treeMenu.subLvmNodes)
                    {
                        BuildTreeEndNode(lvmNode, null, treeNode);
                    }
                }
            }
            if (modelTreeEntity != null)
            {
                sKey = "treeid:" + modelTreeEntity.id + "";
                // Model nodes and directories share the "treeid:" key form; only the text differs.
                if (modelTreeEntity.ReadIsModeNode())
                {
                    sText = modelTreeEntity.nodeName;
                }
                else
                {
                    sText = "[" + modelTreeEntity.nodeName + "]";
                }
                if (TreeNodeData.ContainsKey(sKey))
                {
                    TreeNodeData[sKey] = modelTreeEntity;
                }
                else
                {
                    TreeNodeData.Add(sKey, modelTreeEntity);
                }
                if (TreeMenuNodes.ContainsKey(sKey))
                {
                    treeNode = TreeMenuNodes[sKey];
                    treeNode.Name = sKey;
                    treeNode.Text = sText;
                }
                else
                {
                    treeNode = new TreeNode();
                    treeNode.Name = sKey;
                    treeNode.Text = sText;
                    TreeMenuNodes.Add(sKey, treeNode);
                }
                if (parentNode != null)
                {
                    if (!parentNode.Nodes.ContainsKey(treeNode.Name)) parentNode.Nodes.Add(treeNode);
                }
                if (treeViewTreeMenu.SelectedNode != null && treeViewTreeMenu.SelectedNode.Name == treeNode.Name)
                {
                    //解决选中节点标识驼背阴影问题
                    treeViewTreeMenu.SelectedNode = null;
                    treeViewTreeMenu.SelectedNode = treeNode;
                }
                // Cloud children of every kind sit in childTreeModel and are built by the same
                // method recursively.
                if (modelTreeEntity.childTreeModel != null && modelTreeEntity.childTreeModel.Count > 0)
                {
                    foreach (ModelTreeEntity modelTreeEntitySub in modelTreeEntity.childTreeModel)
                    {
                        BuildTreeNode(null, modelTreeEntitySub, treeNode);
                    }
                }
            }
            return treeNode;
        }

        /// <summary>
        /// Builds a leaf node. The key includes the parent treeid and the lvmid: treeid 12 and
        /// lvmid 7 give "treeid:12-lvmid:7", which cannot collide with a directory key. The leaf
        /// name is shown without brackets.
        /// </summary>
        private TreeNode BuildTreeEndNode(LvmNodeEntity lvmNode, ModelTreeEntity modelTreeEntity, TreeNode parentNode)
        {
            string sKey = null;
            String sText = null;
            TreeNode treeNode = new TreeNode();
            sKey = "treeid:" + lvmNode.treeid + "-" + "lvmid:" + lvmNode.id;
            sText = lvmNode.name;
            if (TreeNodeData.ContainsKey(sKey))
            {
                TreeNodeData[sKey] = lvmNode;
            }
            else
            {
                TreeNodeData.Add(sKey, lvmNode);
            }
            if (TreeMenuNodes.ContainsKey(sKey))
            {
                treeNode = TreeMenuNodes[sKey];
                treeNode.Name = sKey;
                treeNode.Text = sText;
            }
            else
            {
                treeNode = new TreeNode();
                treeNode.Name = sKey;
                treeNode.Text = sText;
                TreeMenuNodes.Add(sKey, treeNode);
            }
            if (parentNode != null)
            {
                if (!parentNode.Nodes.ContainsKey(treeNode.Name)) parentNode.Nodes.Add(treeNode);
            }
            return treeNode;
        }

        /// <summary>
        /// 云端模式加载转换赋权的目录树
        /// </summary>
        private void LoadUserModelTree(bool clearCache=true)
        {
            // The cloud counterpart of LoadTreeMenu: it fetches every node available to the user
            // and binds it as model-tree entities. The clearCache flag works the same way.
            if(clearCache)
            {
                ClearCache();
            }
            int userId = _Config.Bdip.id;
            ResultEntity result = null;
            result = CloudBdipApi.GetOfflineAllChildTreeNodeByUserId(userId);
            List<ModelTreeEntity> treeMenu = null;
            if (result.ReadIsOk())
            {
                treeMenu = JsonHelper.Deserialize<List<ModelTreeEntity>>(result.data);
            }
            BindTreeMenu(null, treeMenu);
        }
        #endregion

        #region 浏览文件

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            string currentPath = "";

            SaveFileDialog dialog = new SaveFileDialog();

            dialog.OverwritePrompt = true;
            dialog.AddExtension = true;
            dialog.CheckPathExists = true;
            dialog.DefaultExt = ".svfzip";
            dialog.Title = Strings.DialogTitleSelectTarget;
            dialog.Filter = string.Join("|", new string[]
            {
                Strings.DialogFilterSvfzip,
                Strings.DialogFilterSvfzip
            });

            if (!string.IsNullOrEmpty(currentPath))
            {
                dialog.FileName = currentPath;
            }

            if (dialog.ShowDialog() == DialogResult.OK)
            {
            }
        }

        #endregion

        #region 确定
        /// <summary>
        /// 执行轻量化方法
        /// 当云端授权到期不许执行任何操作
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // Runs the whole export. The steps are licence check, mode-specific authorisation,
            // target selection, model naming, feature setup, export, zipping, upload-task creation
            // and an optional browser launch. Any failed check returns early with the form still
            // open. In these messages errChioceStr holds the blank-name text and nullNameStr the
            // browser-failure text.
            String LangauageStr = MultiLanguage.GetDefaultLanguage();
            String userinfoStr = "";
            String errChioceStr = "";
            String nullNameStr = "";

            string msgRemindStr = "";

            if (LangauageStr.Equals("Chinese"))
            {
                userinfoStr = "授权信息加载失败，请联系客服!";
                errChioceStr = "名称不能为空";
                nullNameStr = "浏览器打开失败";
                msgRemindStr = "请选择目录/模型";

            }
            if (LangauageStr.Equals("English"))
            {
                userinfoStr = "Fail to load subscription information, please contact support team";
                errChioceStr = "Name cannot be blank";
                nullNameStr = "Explorer opening failed";
                msgRemindStr = "Please select directory / model";
            }

            // A missing licence object stops with a message. A licence that is not activated opens
            // the licence form and stops.
            LicenseInfo licenseInfo = App.GetLicenseInfo(true,null);
            if (licenseInfo == null)
            {
                FormHelper.ShowMessageBox(this, userinfoStr);
                return;
            }
            if (!licenseInfo.IsActivated)
            {
                //加载并打开正版授权页面
                LicenseForm licenseForm = new LicenseForm();
                licenseForm.StartPosition = FormStartPosition.CenterScreen;
                licenseForm.ShowLicenseInfo();
                licenseForm.ShowDialog();
                return;
            }

            /************ 授权检查 获取API编码 **********/
            if (AppData.IsApiKind2Cloud)
            {
                // Cloud mode refreshes authorisation data first. The string value "false" shows
                // the remaining authorised-time dialog and stops.
                AppData.selectAllById();
                if ("false".Equals(AppData.isTransformationModel))
                {
                    //此项目未授权提示 登陆平台机构为【？】可轻量化转换【项目数】还剩【*】天
                    FormAuthorizedTime formAuthorizedTime = new FormAuthorizedTime();
                    formAuthorizedTime.StartPosition = FormStartPosition.CenterScreen;
                    formAuthorizedTime.clearText();
                    formAuthorizedTime.LoadAuthorizedTimeInfo();
                    formAuthorizedTime.ShowDialog();
                    return;
                }
            }
            bool beAuthorityTransModel = true;
            if (AppData.IsApiKind2Cloud)
            {
                // Cloud mode needs a selected model-tree node; it then asks the server whether the
                // user's balance allows a transformation. A failed request also stops, with a
                // localised message.
                if (string.IsNullOrEmpty(SelectedModelTreeNodeId))
                {
                    MessageBox.Show(msgRemindStr, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    treeViewTreeMenu.Focus();
                    return;
                }

                ResultEntity result = CloudBdipApi.CheckModelTrans(AppData.RenreViaEntityInfo.id);
                if (result.ReadIsOk())
                {

                    CheckModelTransEntity checkModelTransEntity = JsonHelper.Deserialize<CheckModelTransEntity>(result.data);
                    if (!checkModelTransEntity.isModelTrans)
                    {
                        string message = $"您当前埃币为{checkModelTransEntity.balance}，无法进行轻量化操作";
                        System.Windows.Forms.MessageBox.Show(message, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                        return;
                    }
                }
                else
                {

                    string message = "";

                    if (LangauageStr.Equals("Chinese"))
                    {
                        message = "您当前的埃币数量未知，无法进行轻量化操作";
                    }
                    if (LangauageStr.Equals("English"))
                    {
                        message = "Your current number of currency is unknown, so you can't perform lightweight operation.";
                    }

                    System.Windows.Forms.MessageBox.Show(message, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                    return;
                }
            }
            else
            {
                // Project mode needs a selected project and a selected tree node, then asks the
                // server for "create" permission. A failed request leaves beAuthority false, which
                // is treated as denied. FormHelper.isAuthority records the outcome in both cases.
                if (string.IsNullOrEmpty(SelectedProjectid))
                {
                    MessageBox.Show(Strings.MessageSelectProject, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    listBoxProjectInfo.Focus();
                    return;
                }

                //项目授权检查
                string sKey = treeViewTreeMenu.SelectedNode == null ? null : treeViewTreeMenu.SelectedNode.Name;
                if (string.IsNullOrEmpty(sKey))
                {
                    MessageBox.Show(msgRemindStr, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    treeViewTreeMenu.Focus();
                    return;
                }
                bool beAuthority = false;
                ResultEntity result = BdipApi.ModelAuthority_selectGlobalAuthority(SelectedProjectid, AppData.RenreViaEntityInfo.id, "create", "1");

                if (result.ReadIsOk())
                {
                    ModelAuthorityEntity modelAuthorityEntity = JsonHelper.Deserialize<ModelAuthorityEntity>(result.data);
                    beAuthority = modelAuthorityEntity.bePermit;
                    FormHelper.isAuthority = beAuthority;
                }
                if (!beAuthority)
                {
                    if (LangauageStr.Equals("Chinese"))
                    {
                        userinfoStr = "你无权上传模型到该项目";
                    }
                    if (LangauageStr.Equals("English"))
                    {
                        userinfoStr = "You do not have authority in this project";
                    }
                    FormHelper.isAuthority = beAuthority;
                    MessageBox.Show(userinfoStr, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }
            }

            // Output locations come from the configured local model path, API mode, active
            // document models, user id and a year-month sub-folder. An empty svfzip path stops
            // before anything is exported.
            PathEntity pathEntity = new PathEntity() { LocalBasePath = _Config.Bdip.LocalModelFullPath, ApiKind = AppData.ApiKind, Models = Autodesk.Navisworks.Api.Application.ActiveDocument.Models, UserId = _Config.Bdip.id.ToString(), SubPathYearMonth = DateUtil.CurrentYearMonth() };
            string SvfzipFilePath = pathEntity.GetFullSvfZipFilePath("");
            if (string.IsNullOrEmpty(SvfzipFilePath))
            {
                MessageBox.Show(Strings.MessageSelectOutputPathFirst, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }
            //根据模型取名称

            string modelName = null;
            // The default model name is the first source file's base name. For example, a path
            // ending in "Plant A.nwd" gives "Plant A".
            FormHelper.modelName = pathEntity.GetNWModelFirstOralFileName();
            String ModelNames = Path.GetFileName(FormHelper.modelName);
            FormHelper.modelName = Path.GetFileNameWithoutExtension(ModelNames);

            FormRename formRename = new FormRename();//创建要跳入的页面
            FormBeCareful FormBeCarefulf = new FormBeCareful();

            if (FormHelper.isFirstClick.Equals("true"))
            {
                formRename.StartPosition = FormStartPosition.CenterScreen;
                formRename.ShowDialog();
            }
            else
            {
                formRename.StartPosition = FormStartPosition.CenterScreen;
                formRename.ShowDialog();
            }

            // On OK, an empty name shows the blank-name message and reopens the rename dialog. The
            // loop ends once a name is entered, and returns from the whole handler if the dialog
            // answers anything other than OK.
            if (formRename.DialogResult == DialogResult.OK)
            {
                modelName = FormHelper.renameStr;
                while (string.IsNullOrEmpty(modelName))
                {
                    if (formRename.DialogResult == DialogResult.OK)
                    {
                        MessageBox.Show(errChioceStr);
                        formRename.StartPosition = FormStartPosition.CenterScreen;
                        formRename.ShowDialog();
                        modelName = FormHelper.renameStr;
                    }
                    if (formRename.DialogResult != DialogResult.OK)
                    {
                        return;
                    }
                }
            }
            // Any answer other than OK from the rename dialog aborts before any feature or config is changed.
            if (formRename.DialogResult != DialogResult.OK)
            {
                
                return;
            }

            // Captured here because the upload call below sends it along with the task.
            initPerm = FormHelper.maxAuthority;

            // The chosen style is applied first, then fixed overrides follow. With Textured,
            // ExcludeTexture ends up false; with Colored, it ends up true.
            VisualStyleInfo visualStyleInfo = cbVisualStyle.SelectedItem as VisualStyleInfo;
            if (visualStyleInfo != null)
            {
                foreach (var kv in visualStyleInfo.Features)
                {
                    _Features.FirstOrDefault(x => x.Type == kv.Key)?.ChangeSelected(_Features, kv.Value);
                }
            }

            // These forced values override whatever InitUI restored: thumbnail and model database
            // on, element data off, and the listed exclusions off.
            SetFeatureSelected(FeatureType.GenerateThumbnail, true);
            SetFeatureSelected(FeatureType.GenerateElementData, false);
            SetFeatureSelected(FeatureType.GenerateModelsDb, true);
            SetFeatureSelected(FeatureType.ExcludeProperties, false);
            SetFeatureSelected(FeatureType.ExcludeLines, false);
            SetFeatureSelected(FeatureType.ExcludePoints, false);
            SetFeatureSelected(FeatureType.ExcludeUnselected, false);

            bool canceled = false;

            // An invalid session shows the licence dialog and returns; leaving the using block
            // disposes the session.
            using (LicenseSession licenseSession = App.CreateSession())
            {
                if (!licenseSession.IsValid)
                {
                    App.ShowLicenseDialog(this);
                    return;
                }

                // The configuration is saved before exporting, so the next InitUI restores these
                // features, target path and style even if the export then fails.
                AppLocalConfig localConfig = _Config.Local;
                localConfig.Features = _Features.Where(x => x.Selected).Select(x => x.Type).ToList();
                localConfig.LastTargetPath = SvfzipFilePath;
                localConfig.VisualStyle = visualStyleInfo?.Key;
                AppConfigManager.Save(_Config);

                var sw = Stopwatch.StartNew();

                try
                {
                    // The form stays disabled for the whole export; finally re-enables it whether
                    // the export succeeds or throws.
                    Enabled = false;
                    // Only entries both selected and enabled take part. Every value is true, and
                    // StartExport reads only the keys.
                    var features = _Features.Where(x => x.Selected && x.Enabled).ToDictionary(x => x.Type, x => true);

                    string message = "";
                    if (LangauageStr.Equals("Chinese"))
                    {
                        message = "正在执行轻量化转换...";
                    }
                    if (LangauageStr.Equals("English"))
                    {
                        message = "Lightweight transformation is being implemented...";
                    }


                    // The progress dialog uses a scale of 100. Its token is checked only after
                    // StartExport returns, to decide whether zipping and uploading happen.
                    using (ProgressHelper progress = new ProgressHelper(this, message, 100))
                    {
                        CancellationToken token = progress.GetCancellationToken();

                        StartExport(localConfig, ExportType.Svfzip, null, features, false, progress.GetProgressCallback(), token);

                        canceled = token.IsCancellationRequested;

                    }

                    sw.Stop();

                    var ts = sw.Elapsed;
                    // The duration keeps whole seconds only; 1 minute 5.8 seconds becomes
                    // 00:01:05.
                    ExportDuration = new TimeSpan(ts.Days, ts.Hours, ts.Minutes, ts.Seconds);

                    Debug.WriteLine(Strings.MessageOperationSuccessAndElapsedTime, this.ExportDuration);
                    DialogResult = DialogResult.OK;

                    // After a completed export, the output directory is re-zipped into the svfzip
                    // path and the upload entity supplies the zip to send.
                    if (!canceled)
                    {
                        //获取待上传工程文件路径
                        UploadFileEntity uploadFileEntity = TransModelService.Instance.OpenView(pathEntity, false);
                        uploadFileEntity.FeatchSourceFileSubPath(_Config.Bdip.LocalModelFullPath);
                        string iccDir = uploadFileEntity.ZipFileFullPath;

                        // The old file is deleted first, so the zip is written fresh from the
                        // output directory.
                        FileAccessHelper.DeleteFile(SvfzipFilePath);
                        ZipUtil.ZipDirectory(pathEntity.GetFullSvfZipFilePathWithOutExt(), SvfzipFilePath);

                        //返回待上传工程信息实体
                        if (string.IsNullOrEmpty(iccDir))
                        {
                            bool isRetry = FormHelper.ShowMessageAskBox(this, Strings.MessageExportBdipFail);
                        }
                        else
                        {
                            //获取本地模型信息实体
                            LocalModelInfoEntity localModelInfoEntity = TransModelService.Instance.FetchLocalModelInfo(_Config.Bdip.LocalModelFullPath, iccDir, SvfzipFilePath);

                            //启动处理信息
                            ConstantDefine.ModelUploadType modelUploadType = ConstantDefine.ModelUploadType.模型新建;
                            if (this.radioButtonModelUpdate2.Checked)
                            {
                                modelUploadType = ConstantDefine.ModelUploadType.模型更新;
                            }
                            if (this.radioButtonModelExtend3.Checked)
                            {
                                modelUploadType = ConstantDefine.ModelUploadType.资料更新;
                            }
                            string SelectedProjectIdStr;
                            string SelectedLvmidStr;
                            string SelectedTreeidStr;
                            // Cloud mode has no project. The lvmid is the selected node's id, and
                            // the treeid is its parent for a model node or itself for a directory.
                            // Model node 40 under directory 12 gives treeid "12" and lvmid "40";
                            // directory 12 gives "12" for both.
                            if (AppData.IsApiKind2Cloud)
                            {
                                SelectedProjectIdStr = string.Empty;
                                SelectedLvmidStr = SelectedModelTreeNode.id + string.Empty;
                                SelectedTreeidStr = (SelectedModelTreeNode.ReadIsModeNode() ? SelectedModelTreeNode.parentId : SelectedModelTreeNode.id) + string.Empty;
                            }
                            else
                            {
                                SelectedProjectIdStr = SelectedProjectid;
                                SelectedTreeidStr = SelectedTreeid;
                                SelectedLvmidStr = SelectedLvmid;
                            }
                            //上传后返回待转换状态
                            bool beClick = true;
                            // A failed task creation asks whether to retry; yes repeats the call
                            // with the same arguments, and no leaves the loop.
                            while (beClick)
                            {
                                ResultEntity resultEntity = TransModelService.Instance.CreateLvmUploadTask(localModelInfoEntity, modelUploadType, modelName, SelectedProjectIdStr,
    SelectedTreeidStr, SelectedLvmidStr, AppData.RenreViaEntityInfo.id, AppData.RenreViaEntityInfo.lastname, pathEntity.GetFullNewSourceFileSubPath(), initPerm);
                                if (!resultEntity.ReadIsOk())
                                {
                                    //上传资料到平台管理 创建任务失败 是否重试
                                    beClick = FormHelper.ShowMessageAskBox(this, Strings.MessageUploadBdipFail);
                                }
                                else
                                {
                                    beClick = false;
                                    string tempId = "";
                                    // The returned id comes from treeid in cloud mode and from
                                    // lvmid in project mode. When the typed read gives null, the
                                    // same field is read from the raw JToken.
                                    UploadTaskEntity uploadTaskEntity = JsonHelper.Deserialize<UploadTaskEntity>(resultEntity.data);
                                    if (uploadTaskEntity != null)
                                    {
                                        if (AppData.IsApiKind2Cloud)
                                        {
                                            tempId = uploadTaskEntity.treeid + "";
                                        }
                                        else
                                        {
                                            tempId = uploadTaskEntity.lvmid + "";
                                        }
                                    }
                                    else
                                    {
                                        //需要替换反序列化对象实体操作json字符串否则无法强转
                                        //在此处时动态类型[Newtonsoft.Json.Linq.JObject]而非供序列化的实体
                                        JToken jToken = resultEntity.data as JToken;
                                        if (jToken != null)
                                        {
                                            if (AppData.IsApiKind2Cloud)
                                            {
                                                tempId = jToken["treeid"] + "";
                                            }
                                            else
                                            {
                                                tempId = jToken["lvmid"] + "";
                                            }
                                        }
                                    }
                                    // Only with a returned id does the success prompt appear. Its
                                    // {0} is filled with ExportDuration.
                                    if (!string.IsNullOrEmpty(tempId))
                                    {
                                        //转换成功，是否查看？转换+上传+转换
                                        if (LangauageStr.Equals("Chinese"))
                                        {
                                            message = "模型轻量化转换成功!(耗时: {0})，开始上传到BDIP。是否打开平台操作离线模型？";
                                        }
                                        if (LangauageStr.Equals("English"))
                                        {
                                            message = "The model lightweight transformation is successful! (time consuming: {0}), and uploaded to BDIP. Do you want to open platform and operate offline model?";
                                        }

                                        bool IsConfirm = FormHelper.ShowMessageAskBoxByMsgBox(this, string.Format(message, this.ExportDuration));
                                        if (IsConfirm)
                                        {
                                            int bdipserverid = _Config.Bdip.id;
                                            // The platform address carries the login, password,
                                            // server-side user id, returned id and project id, so
                                            // the browser opens on the uploaded model.
                                            string downUrlConfirm = AppData.Get_BdipServerVerifyLoginUrl(_Config.Bdip.loginid, _Config.Bdip.password
                                                , bdipserverid + @"", tempId + "", SelectedProjectIdStr);
                                            bool brwResult = BrowserHelper.OpenBrowserUrl(downUrlConfirm);
                                            if (!brwResult)
                                            {
                                                FormHelper.ShowMessageBox(this, nullNameStr);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }

                }
                catch (IOException ex)
                {
                    sw.Stop();
                    Debug.WriteLine(Strings.MessageOperationFailureAndElapsedTime, sw.Elapsed);

                    // File-system errors get the file-save message with their text, while any
                    // other exception shows its full ToString. Both mark the dialog result Cancel.
                    FormHelper.ShowMessageBox(this, String.Format(Strings.MessageFileSaveFailure, ex.Message));
                    DialogResult = DialogResult.Cancel;
                }
                catch (Exception ex)
                {
                    sw.Stop();
                    Debug.WriteLine(Strings.MessageOperationFailureAndElapsedTime, sw.Elapsed);
                    FormHelper.ShowMessageBox(this, ex.ToString());
                    DialogResult = DialogResult.Cancel;
                }
                finally
                {
                    Enabled = true;
                }
            }

            // canceled is still false after a finished export and after an exception caught above,
            // so in both cases the form closes with OK. Only a cancellation through the progress
            // token keeps it open.
            if (!canceled)
            {
                DialogResult = DialogResult.OK;
                Close();
            }

        }

        /// <summary>
        /// Runs the property-database tool on a file and logs its output. Paths with spaces are
        /// quoted, so C:\out\a b.svfzip becomes the argument -i "C:\out\a b.svfzip". ReadToEnd
        /// blocks until the tool closes its output. Null means the file or tool is missing, or the
        /// process did not start.
        /// </summary>
        private Process GenerateModelsDb(string filePath)
        {
            if (!File.Exists(filePath)) return null;

            var toolPath = SystemUtil.GetNavisworkCreatePropDbToolsPath();
            if (!File.Exists(toolPath)) return null;

            var argPath = (filePath.Contains(' ') ? "\"" + filePath + "\"" : filePath);
            var psi = new ProcessStartInfo(toolPath, "-i " + argPath)
            {
                CreateNoWindow = true,
                UseShellExecute = false,
                RedirectStandardError = true,
                RedirectStandardInput = true,
                RedirectStandardOutput = true
            };
            var proc = System.Diagnostics.Process.Start(psi);
            if (proc == null) return null;

            var message = proc.StandardOutput.ReadToEnd();
            LogService.LogDay("|||||||===========" + filePath + "|||||||" + message);
            return proc;
        }

        private Process GenerateThumbnail(string filePath)
        {
            if (!File.Exists(filePath)) return null;

            var toolPath = SystemUtil.GetNavisworkCreateThumbnailToolsPath();
            if (!File.Exists(toolPath)) return null;

            var argPath = (filePath.Contains(' ') ? "\"" + filePath + "\"" : filePath);
            var psi = new ProcessStartInfo(toolPath, "-i " + argPath)
            {
                CreateNoWindow = true,
                UseShellExecute = false,
                RedirectStandardError = true,
                RedirectStandardInput = true,
                RedirectStandardOutput = true
            };
            var proc = System.Diagnostics.Process.Start(psi);
            if (proc == null) return null;

            return proc;
        }
        #endregion

        #region 取消
        /// <summary>
        /// Closes with Cancel without exporting.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }
        #endregion

        /// <summary>
        /// Runs one export into localConfig.LastTargetPath, logging through RuntimeLog. When the
        /// two external tools are present on disk, they are added as plugins with "-i" and the
        /// target path. Progress values are cast to int before being passed to the callback.
        /// Afterwards the output is checked for model.sdb and generation is retried if needed.
        /// </summary>
        private void StartExport(
            AppLocalConfig localConfig,
            ExportType exportType,
            Stream outputStream,
            Dictionary<FeatureType, bool> features,
            bool useShareTexture,
            Action<int> progressCallback,
            CancellationToken cancellationToken)
        {
            using (RuntimeLog log = new RuntimeLog())
            {
                // Only the keys of the features dictionary become the feature list; a null
                // dictionary gives an empty list.
                ExportConfig config = new ExportConfig
                {
                    TargetPath = localConfig.LastTargetPath,
                    ExportType = exportType,
                    OutputStream = outputStream,
                    Features = features == null ? new List<FeatureType>() : new List<FeatureType>(features.Keys),

                    Trace = log.Log,
                };

                //在原有基础进行增强，生成属性数据库进行 剖切、测量、分析
                //usage-1 此工具目的生成属性数据库 generate db for element,floor,room,grid properties
                string toolPath01 = SystemUtil.GetNavisworkCreatePropDbToolsPath();
                if (File.Exists(toolPath01))
                {
                    // Each plugin is tagged with the feature it serves and gets the same target
                    // path the exporter writes to.
                    config.Addins.Add(new ExportPlugin(FeatureType.GenerateModelsDb, toolPath01, new string[] { "-i", config.TargetPath }));
                }

                //usage-2 此工具目的生成预览图 generate icon
                string toolPath02 = SystemUtil.GetNavisworkCreateThumbnailToolsPath();
                if (File.Exists(toolPath02))
                {
                    config.Addins.Add(new ExportPlugin(FeatureType.GenerateThumbnail, toolPath02, new string[] { "-i", config.TargetPath }));
                }

                Exporter.ExportToSvf(config, x =>
                {
                    progressCallback?.Invoke((int)x);
                }, cancellationToken);
                // A missing model.sdb after all retries is only logged, so the caller still treats
                // the export as finished.
                bool swResult = this.checkGenerateModelsDb(config.TargetPath);
                if (!swResult)
                {
                    LogService.LogDay("model.sdb生成失败，：" + config.TargetPath);
                }
            }
        }

        /// <summary>
        /// Looks for a "model.sdb" entry in the package, reading entry names as gb2312. When it is
        /// missing, it reruns the database tool and checks again, up to retry times. With the
        /// default of 10 there are at most 11 checks. If the entry appears after the third run, it
        /// returns true at the check inside the fourth pass, before a fourth run.
        /// </summary>
        private bool checkGenerateModelsDb(string targetPath, int retry = 10)
        {
            bool hasModelDb = ZipHelper.hasModelSdb(targetPath, null, "model.sdb", "gb2312");
            for (int i = 0; i < retry; i++)
            {
                if (hasModelDb) break;
                LogService.Log("model.sdb未生成成功，正在第" + i + "次重试");
                GenerateModelsDb(targetPath);
                hasModelDb = ZipHelper.hasModelSdb(targetPath, null, "model.sdb", "gb2312");
            }

            return hasModelDb;
        }

        #region 管理TAG
        /// <summary>
        /// Opens the licence form modally to show the current licence details.
        /// </summary>
        private void btnLicense_Click(object sender, EventArgs e)
        {
            LicenseForm licenseForm = new LicenseForm();
            licenseForm.StartPosition = FormStartPosition.CenterScreen;
            licenseForm.ShowLicenseInfo();
            licenseForm.ShowDialog();
        }
        #endregion

        private void InitFeatureList()
        {
            lvFeatures.ShowItemToolTips = true;

            AppLocalConfig localConfig = _Config.Local;
            if (localConfig.Features != null && localConfig.Features.Count > 0)
            {
                foreach (var featureType in localConfig.Features)
                {
                    _Features.FirstOrDefault(x => x.Type == featureType)?.ChangeSelected(_Features, true);
                }
            }

            lvFeatures.Items.Clear();
            foreach (FeatureInfo item in _Features)
            {
                var lvi = new ListViewItem(new string[] { item.Title, item.Description });
                lvi.ToolTipText = item.Description;

                var item2 = lvFeatures.Items.Add(lvi);
                item2.Checked = item.Selected;
                item2.Tag = item;
            }
        }

        /// <summary>
        /// Publishes the whole config through AppData.appConfig for code that runs during the
        /// transformation. It re-selects each saved feature, then applies the saved visual style. A
        /// saved "Textured" key sets ExcludeTexture to false, and a null or unknown key falls back
        /// to Colored.
        /// </summary>
        private void InitUI()
        {
            var config = _Config.Local;
            RenreVia.BimEngine.Navisworks.Core.Common.AppData.appConfig = _Config;//在转换中使用读取configs中的值
            if (config.Features != null && config.Features.Count > 0)
            {
                foreach (var featureType in config.Features)
                {
                    _Features.FirstOrDefault(x => x.Type == featureType)?.ChangeSelected(_Features, true);
                }
            }

            var visualStyleInfo = _VisualStyles.FirstOrDefault(x => x.Key == config.VisualStyle) ?? _VisualStyleDefault;
            foreach (var kv in visualStyleInfo.Features)
            {
                _Features.FirstOrDefault(x => x.Type == kv.Key)?.ChangeSelected(_Features, kv.Value);
            }

            // Selecting by instance works because the combo was filled with these same
            // VisualStyleInfo objects.
            this.cbVisualStyle.SelectedItem = visualStyleInfo;
        }

        /// <summary>
        /// 关于我们的窗体
        /// </summary>
        private void buttonAboutUs_Click(object sender, EventArgs e)
        {
            // Shows the about dialog modally at screen centre.
            FormAboutUs formAboutApp = new FormAboutUs();
            formAboutApp.StartPosition = FormStartPosition.CenterScreen;
            formAboutApp.ShowDialog();
        }

        private void buttonViewModel_Click(object sender, EventArgs e)
        {
            string currentPath = "";
            if (_Config.Local.LastTargetPath != null)
                currentPath = _Config.Local.LastTargetPath;
        }

        private void linkLabelWpf_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            FormMain form = new FormMain();
            form.StartPosition = FormStartPosition.CenterScreen;
            form.ShowDialog();
        }

        /// <summary>
        /// The upload button runs exactly the same checks, export and upload as OK.
        /// </summary>
        private void buttonUpload_Click(object sender, EventArgs e)
        {
            btnOK_Click(sender, e);

        }

        /// <summary>
        /// Dock自定义中设置显示与否
        /// </summary>
        private void buttonSetting_Click(object sender, EventArgs e)
        {
            // labelOptions visibility serves as the current state, so each click flips between
            // showing and hiding the options.
            showOrHideSetting(!labelOptions.Visible);
        }

        /// <summary>
        /// 上传转换页面外观动态文本修改
        /// </summary>
        public void changeLanguage()
        {
            // Applies the current language to the option group captions; showOrHideSetting calls
            // it on every toggle.
            String LangauageStr = MultiLanguage.GetDefaultLanguage();

            if (LangauageStr.Equals("Chinese"))
            {
                this.gpGeneral.Text = "基本：";
                this.lblVisualStyle.Text = "视觉样式：";
                this.gpExclude.Text = "排除";
                this.cbExcludeElementProperties.Text = "图元属性";
                this.cbExcludeLines.Text = "模型线";
                this.cbExcludeModelPoints.Text = "模型点";
                this.cbExcludeUnselectedElements.Text = "未选中图元";
            }
            if (LangauageStr.Equals("English"))
            {
                this.gpGeneral.Text = "Basics：";
                this.lblVisualStyle.Text = "Visual style：";
                this.gpExclude.Text = "Exclude";
                this.cbExcludeElementProperties.Text = "Metafile attribute";
                this.cbExcludeLines.Text = "Model line";
                this.cbExcludeModelPoints.Text = "Model point";
                this.cbExcludeUnselectedElements.Text = "Unselected primitive";
            }

        }
        /// <summary>
        /// Shows or hides the option label and group together and relabels the toggle button.
        /// Chinese labels come from the Strings resources, while English ones are literal.
        /// </summary>
        private void showOrHideSetting(bool beShow)
        {
            //当前页面动态显示隐藏设置
            changeLanguage();

            String LangauageStr = MultiLanguage.GetDefaultLanguage();

            if (beShow)
            {
                labelOptions.Visible = true;
                groupBoxFeatures.Visible = true;
                if (LangauageStr.Equals("Chinese"))
                {
                    buttonSetting.Text = Strings.LabelHideExportOptions;
                }
                if (LangauageStr.Equals("English"))
                {
                    buttonSetting.Text = "Hide conversion parameter settings";
                }

            }
            else
            {

                labelOptions.Visible = false;
                groupBoxFeatures.Visible = false;
                if (LangauageStr.Equals("Chinese"))
                {
                    buttonSetting.Text = Strings.LabelChangeExportOptions;
                }
                if (LangauageStr.Equals("English"))
                {
                    buttonSetting.Text = "Change conversion parameter settings";
                }

            }
        }


        /// <summary>
        /// Does nothing when no entry has the given type; otherwise the change goes through
        /// ChangeSelected with the whole list.
        /// </summary>
        private void SetFeatureSelected(FeatureType featureType, bool selected)
        {
            _Features.FirstOrDefault(x => x.Type == featureType)?.ChangeSelected(_Features, selected);
        }

        /// <summary>
        /// Wired to btn_authorizedTime, which Load makes visible only in cloud mode; it opens the
        /// authorised-time dialog.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            //云端授权
            FormAuthorizedTime formAuthorizedTime = new FormAuthorizedTime();
            formAuthorizedTime.StartPosition = FormStartPosition.CenterScreen;
            formAuthorizedTime.ShowDialog();
        }
    }
}
