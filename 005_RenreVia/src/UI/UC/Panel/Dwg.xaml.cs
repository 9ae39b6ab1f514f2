/*
 * This WPF panel sets up DWG conversion and upload. The user picks DWG files or a whole folder,
 * picks a target folder in a tree, and chooses 2D, 3D or both; the panel then runs DwgModelService
 * on a BackgroundWorker. The tree comes either from the project model tree (a project list is
 * shown) or from the user's cloud tree (the list column is hidden), depending on
 * AppData.IsApiKind2Cloud. TreeNodeData and TreeMenuNodes cache the built nodes by string key, so
 * a later rebuild updates the same PropertyNodeItem objects. Progress events from the service come
 * back through OnClickMouse and are sent to the UI dispatcher before they change the mask and
 * progress bar. Starting a run goes through a reminder file check, then license and permission
 * checks. In folder mode it also builds a JSON folder tree in the shared AppData fields and posts
 * it before the worker starts. The panel also manages the font library and its download.
 */
using Obmevan.ForgeEngine.Common.Formats.Svf.Dwg;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Libs;
using ZenlaVia.Core.Libs.BimDwg;
using ZenlaVia.Core.Libs.BimDwg.Config;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Dwg;
using ZenlaVia.Core.Model.ModelTrans.Dwg;
using FeatureType = Obmevan.ForgeEngine.Common.Formats.Svf.Dwg.FeatureType;
using ZenlaVia.Core.Model.ModelTree;
using ZenlaVia.Core.Model.Upload;
using ZenlaVia.Core.Model.Vto;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Utils;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Security;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;

namespace RenreVia.UI.UC.Panel
{
    /// <summary>
    /// Dwg.xaml 的交互逻辑
    /// </summary>
    public partial class Dwg : BaseUserControl
    {
        /// <summary>
        /// Created once in the constructor and reused for every file pick. It allows several files
        /// and filters to *.dwg, so FileNames can hold more than one path.
        /// </summary>
        System.Windows.Forms.OpenFileDialog openFileDialog1;
        /// <summary>
        /// Folder picker for the folder mode. It is created when the field is initialised and
        /// reused for every click.
        /// </summary>
        System.Windows.Forms.FolderBrowserDialog openFolderDialog = new System.Windows.Forms.FolderBrowserDialog();
        /// <summary>
        /// Runs the conversion off the UI thread. DoWork touches controls only through
        /// Dispatcher.Invoke, and RunWorkerCompleted does nothing, so the tree reload happens
        /// inside DoWork itself.
        /// </summary>
        BackgroundWorker backgroundWorkerDwgModel;

        #region 属性

        /// <summary>
        /// 当前树节点的数据项
        /// </summary>
        public Dictionary<string, object> TreeNodeData
        {
            // Created lazily, so callers never get null. BindData and ClearCache set it to null to
            // reset it, and the next read makes a fresh empty dictionary.
            get
            {
                if (treeNodeData == null)
                    treeNodeData = new Dictionary<string, object>();
                return treeNodeData;
            }
            set
            {
                treeNodeData = value;
            }
        }
        /// <summary>
        /// Maps a node key such as "treeid:12" or "treeid:12-lvmid:7" to the entity it was built
        /// from. The value is a TreeMenuEntity, a ModelTreeEntity or an LvmNodeEntity, which is why
        /// it is typed as object.
        /// </summary>
        private Dictionary<string, object> treeNodeData;

        /// <summary>
        /// 属性面板总的树节点
        /// </summary>
        public Dictionary<string, PropertyNodeItem> TreeMenuNodes
        {
            // Same lazy creation as TreeNodeData. This map holds the PropertyNodeItem for each
            // key, so BuildTreeNode and BuildTreeEndNode reuse an existing node instead of making
            // a second one for the same key.
            get
            {
                if (treeMenuNodes == null)
                    treeMenuNodes = new Dictionary<string, PropertyNodeItem>();
                return treeMenuNodes;
            }
            set
            {
                treeMenuNodes = value;
            }
        }
        /// <summary>
        /// Backing field; null means the cache was cleared and will be created again on the next
        /// read.
        /// </summary>
        private Dictionary<string, PropertyNodeItem> treeMenuNodes;


        /// <summary>
        /// 当前选中的项目对象
        /// </summary>
        private ProjectInfoEntity SelectedProjectInfo
        {
            // Set in listBoxProjectInfo_SelectionChanged and cleared by BindData(true). It is
            // passed to DwgModelService, copied onto new tree nodes, and its id is used for the
            // upload permission check.
            get;
            set;
        }

        /// <summary>
        /// 当前选中的模型树节点
        /// </summary>
        public TreeMenuEntity SelectedTreeMenu
        {
            // In this class it is only reset to null, by BindData and ClearCache.
            get;
            set;
        }


        /// <summary>
        /// 当前选中的构件
        /// </summary>
        public LvmNodeEntity SelectedLvmNode
        {
            get;
            set;
        }

        /// <summary>
        /// 当前选中的文件夹
        /// </summary>
        public PropertyNodeItem SelectedModelFolder
        {
            // The folder node that uploads go into, worked out by FeachSelectedModelFolder. While
            // it is null RefreshUIButton turns Run off, and DoWork sends "0" as the parent id
            // instead of ModelTreeMenuId.
            get;
            set;
        }

        #endregion

        #region 党项目选择切换时，需要转换为新的项目，即数据需要清除
        /// <summary>
        /// 转换过程中是否一直保持显示进度条
        /// </summary>
        private bool IsShowMaskAlways { get; set; } = false;
        /// <summary>
        /// Loaded once on the first read of AppConfigInstance and kept for the life of the control.
        /// </summary>
        private AppConfig _Config;
        public AppConfig AppConfigInstance
        {
            // Each read loads the config only if it is not loaded yet. It also makes sure Local
            // and Local.Features exist, so callers can write to AppConfigInstance.Local without a
            // null check.
            get
            {
                if (_Config == null)
                {
                    _Config = AppConfigManager.Load();
                }

                if (_Config.Local == null)
                {
                    _Config.Local = new AppLocalConfig();
                }
                // An empty list counts the same as a missing one and is replaced by the seven
                // default features. GeneralCommandArguments overwrites this list with the user's
                // choices before each run.
                if (_Config.Local.Features == null || _Config.Local.Features.Count == 0)
                {
                    _Config.Local.Features = new System.Collections.Generic.List<FeatureType>()
                    {
                        FeatureType.export2D, FeatureType.generateLeaflet,
                        FeatureType.export3D, FeatureType.includeInvisibleLayers,
                        FeatureType.includeLayouts,FeatureType.generateThumbnail,FeatureType.generateModelsDb
                    };
                }
                return _Config;
            }
        }

        /// <summary>
        /// 转换目标类型
        /// </summary>
        private List<FeatureInfo> _Features;
        /// <summary>
        /// The seven feature entries that the mode radio buttons and check boxes toggle through
        /// SetFeature. GeneralCommandArguments turns the entries that are Selected and Enabled into
        /// the FeatureType list stored in the config.
        /// </summary>
        public List<FeatureInfo> Features
        {
            get
            {
                // Built once. Each entry starts with both trailing flags true, so before any
                // toggling every feature counts as selected and enabled.
                if (_Features == null)
                {
                    _Features = new List<FeatureInfo>()
                    {
                        new FeatureInfo(FeatureType.export2D, Strings.FeatureNameExportMode2D,Strings.FeatureDescriptionExportMode2D,true, true),
                        new FeatureInfo(FeatureType.generateLeaflet, Strings.FeatureNameGenerateLeaflet,Strings.FeatureDescriptionGenerateLeaflet,true, true),
                        new FeatureInfo(FeatureType.export3D, Strings.FeatureNameExportMode3D,Strings.FeatureDescriptionExportMode3D,true, true),
                        new FeatureInfo(FeatureType.includeInvisibleLayers, Strings.FeatureNameIncludeInvisibleLayers,Strings.FeatureDescriptionIncludeInvisibleLayers,true, true),
                        new FeatureInfo(FeatureType.includeLayouts, Strings.FeatureNameIncludeLayouts,Strings.FeatureDescriptionIncludeLayouts,true, true),

                        new FeatureInfo(FeatureType.generateModelsDb, Strings.FeatureNameGenerateModelsDb,Strings.FeatureDescriptionGenerateModelsDb,true, true),
                        new FeatureInfo(FeatureType.generateThumbnail, Strings.FeatureNameGenerateThumbnail,Strings.FeatureDescriptionGenerateThumbnail,true, true),
                    };
                }
                return _Features;
            }
            set
            {
                _Features = value;
            }
        }
        #endregion
        /// <summary>
        /// Holds the text "true" or "false" to match the isCheck value in the reminder cache file.
        /// radioImg_MouseLeftButtonDown flips it and writes it back to the file.
        /// </summary>
        string isCheck = "false";
        /// <summary>
        /// The constructor wires every handler that is not set in XAML. It subscribes to the
        /// DwgModelService singleton's progress event and the LanguageService event, attaches the
        /// worker's DoWork, and sets up the DWG file dialog.
        /// </summary>
        public Dwg()
        {
            InitializeComponent();
            backgroundWorkerDwgModel = new BackgroundWorker();
            // DwgModelService.Instance is shared, so progress events from any conversion it runs
            // reach this panel through Instance_OnClickMouse.
            DwgModelService.Instance.OnClickMouse += Instance_OnClickMouse;
            backgroundWorkerDwgModel.DoWork += backgroundWorkerDwgModel_DoWork;
            backgroundWorkerDwgModel.RunWorkerCompleted += backgroundWorkerDwgModel_RunWorkerCompleted;

            // All six radio-button handlers call refreshCbGenerateLeaflet. The leaflet check box
            // then stays in step with the mode, whether a button is checked or unchecked.
            rbMode2D.Checked += rbMode2D_Checked;
            rbMode2D.Unchecked += rbMode2D_Unchecked;
            rbMode3D.Checked += rbMode3D_Checked;
            rbMode3D.Unchecked += rbMode3D_Unchecked;
            rbModeAll.Checked += rbModeAll_Checked;
            rbModeAll.Unchecked += rbModeAll_Unchecked;

            LanguageService.Instance.OnClickMouse += LanguageInstance_OnClickMouse;
            this.Loaded += Model_Loaded;

            // Multiselect is on, so both FileName and FileNames are filled after the dialog
            // closes; the handler uses FileNames for the config.
            openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            openFileDialog1.Multiselect = true;  //表示选择文件可以多选
            openFileDialog1.Filter = "(*.dwg)|*.dwg";
            openFileDialog1.RestoreDirectory = true;

            // Hover handlers only swap the foreground colour of the close and cancel/know text
            // buttons.
            btnCancel.MouseEnter += BtnCancel_MouseEnter;
            btnCancel.MouseLeave += BtnCancel_MouseLeave;

            fontsClose.MouseEnter += FontsClose_MouseEnter;
            fontsClose.MouseLeave += FontsClose_MouseLeave;

            btnKnow.MouseEnter += BtnKnow_MouseEnter;
            btnKnow.MouseLeave += BtnKnow_MouseLeave;

            remintClose.MouseEnter += RemintClose_MouseEnter;
            remintClose.MouseLeave += RemintClose_MouseLeave;
        }
        /// <summary>
        /// Handles the language-change command by relabelling the toolbar buttons. data is compared
        /// with Equals, so it must not be null for "command_change_lang"; any other language code
        /// leaves the labels as they are.
        /// </summary>
        private void LanguageInstance_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            switch (eventCode)
            {
                case "command_change_lang":
                    if (data.Equals("zh-CN"))
                    {
                        btnSelectDwgModelFile.LabelText = "选择文件";
                        btnSelectDwgModelFolder.LabelText = "选择文件夹";
                        btnDwgVideo.LabelText = "转换帮助";
                        btnDwgVideo.ToolTip = "转换帮助";
                        btnRun.LabelText = "上传";
                        btnFontFactory.LabelText = "字体库管理";
                        btnLicense.LabelText = "轻量化授权管理";
                    }
                    if (data.Equals("en-US"))
                    {
                        btnSelectDwgModelFile.LabelText = "Select the file";
                        btnSelectDwgModelFolder.LabelText = "Select Folder";
                        btnDwgVideo.LabelText = "Conver...";
                        btnDwgVideo.ToolTip = "Conversion help";
                        btnRun.LabelText = "Run";
                        btnFontFactory.LabelText = "Font library management";
                        btnLicense.LabelText = "Authorization management";
                    }
                    // For "ru-RU" only the file button's label is set.
                    if (data.Equals("ru-RU"))
                    {
                        btnSelectDwgModelFile.LabelText = "选择文件";
                    }
                    break;
            }
        }

        /// <summary>
        /// Runs each time the control is loaded. It hides the reminder and font-download pop-ups,
        /// sets the license form to the DWG request type, and sets the labels from App.Language.
        /// </summary>
        private void Model_Loaded(object sender, RoutedEventArgs e)
        {
            remindSevenDays.Visibility = Visibility.Collapsed;
            downloadFonts.Visibility = Visibility.Collapsed;
            licenseFormItem.LicenseRequestType = ConstantDefine.LicenseRequestTypeDefine.transDwg;
            if (App.Language.Equals("zh-CN"))
            {
                btnSelectDwgModelFile.LabelText = "选择文件";
                btnSelectDwgModelFolder.LabelText = "选择文件夹";
                btnDwgVideo.LabelText = "转换帮助";
                btnDwgVideo.ToolTip = "转换帮助";
                btnRun.LabelText = "上传";
                btnFontFactory.LabelText = "字体库管理";
            }
            if (App.Language.Equals("en-US"))
            {
                btnSelectDwgModelFile.LabelText = "Select the file";
                btnSelectDwgModelFolder.LabelText = "Select Folder";
                btnDwgVideo.LabelText = "Conver...";
                btnDwgVideo.ToolTip = "Conversion help";
                btnRun.LabelText = "Run";
                btnFontFactory.LabelText = "Font library management";
                btnLicense.LabelText = "Authorization management";
            }
            if (App.Language.Equals("ru-RU"))
            {
                btnSelectDwgModelFile.LabelText = "选择文件";
            }

            // The authorized-time button is shown only for the two BdipCode values listed here.
            // btnUploadRun checks the same two values to pick the cloud conversion path.
            string bdipCode = AppData.BdipCode.ToString();
            if ("CloudBdipA".Equals(bdipCode) || "MyCloudBdip".Equals(bdipCode))
            {
                btnAuthorizedTime.Visibility = Visibility.Visible;
            }
            else
            {
                btnAuthorizedTime.Visibility = Visibility.Collapsed;
            }
        }
        #region 事件成功后回调函数
        /// <summary>
        /// The service may raise this event from the worker thread, so Invoke runs the UI update on
        /// the dispatcher and waits for it. data must be a ModelData or null; any other type makes
        /// the cast throw.
        /// </summary>
        private void Instance_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            App.Current.Dispatcher.Invoke(new System.Action(() =>
            {
                ModelData modelData = (ModelData)data;
                ShowDwgModelProgress(eventCode, true, modelData);
            }));
        }
        #endregion


        /// <summary>
        /// With clean=true it resets the mode to 2D with the leaflet on, clears the file text,
        /// lists, caches and selections, and then updates the Run button. ResetUIControls and the
        /// mode-specific load run in either case.
        /// </summary>
        public void BindData(bool clean = false)
        {
            if (clean)
            {
                rbMode2D.IsChecked = true;
                cbGenerateLeaflet.IsChecked = true;
                listBoxProjectInfo.ItemsSource = null;
                modelTreeView.ItemsSource = null;
                txtSelectDwgModelFile.Text = string.Empty;
                licenseGrid.Visibility = Visibility.Collapsed;
                TreeNodeData = null;
                TreeMenuNodes = null;
                SelectedProjectInfo = null;
                SelectedTreeMenu = null;
                SelectedLvmNode = null;
                SelectedModelFolder = null;
                // ItemsSource was just set to null, so nothing is selected and SelectedModelFolder
                // stays null. RefreshUIButton then turns Run off.
                FeachSelectedModelFolder();
                RefreshUIButton();
            }
            // Sets the column width for the current mode before the data loads, so the project
            // list is hidden in cloud mode.
            ResetUIControls();
            if (AppData.IsApiKind2Cloud)
            {
                LoadUserModelTree();
            }
            else
            {
                LoadProjectInfo();
            }
        }

        /// <summary>
        /// Cloud mode has no project list, so its column is collapsed to width 0. Otherwise it gets
        /// a fixed 200 pixels.
        /// </summary>
        public void ResetUIControls()
        {
            if (AppData.IsApiKind2Cloud)
            {
                projectListColumn.Width = new GridLength(0);
            }
            else
            {
                projectListColumn.Width = new GridLength(200);
            }
        }

        /// <summary>
        /// Fetches the current user's projects. A failed result leaves the list null, so the list
        /// box shows nothing. "name" and "id" name properties of ProjectInfoEntity used for display
        /// and for SelectedValue.
        /// </summary>
        public void LoadProjectInfo()
        {
            long userId = AppData.MyInfo.id;
            ResultEntity result = null;
            result = BdipApi.GetUserProjects(userId);
            List<ProjectInfoEntity> projectInfoList = null;
            if (result.ReadIsOk())
            {
                projectInfoList = JsonHelper.Deserialize<List<ProjectInfoEntity>>(result.data);
            }
            listBoxProjectInfo.ItemsSource = projectInfoList;
            listBoxProjectInfo.DisplayMemberPath = "name";
            listBoxProjectInfo.SelectedValuePath = "id";
        }

        /// <summary>
        /// Loads the user's whole offline tree in one call and binds it as root nodes. The node
        /// caches are not cleared here, so nodes with an existing key are updated and reused.
        /// </summary>
        private void LoadUserModelTree(bool clearCache = true)
        {
            long userId = AppData.MyInfo.id;
            ResultEntity result = null;
            result = CloudBdipApi.GetOfflineAllChildTreeNodeByUserId(userId);
            List<ModelTreeEntity> modelTreeEntityList = null;
            if (result.ReadIsOk())
            {
                modelTreeEntityList = JsonHelper.Deserialize<List<ModelTreeEntity>>(result.data);
            }
            BindTreeMenu(null, modelTreeEntityList);
        }

        /// <summary>
        /// Clears the node caches and the tree and leaf selections. SelectedProjectInfo and
        /// SelectedModelFolder are kept.
        /// </summary>
        private void ClearCache()
        {
            TreeNodeData = null;
            TreeMenuNodes = null;
            SelectedTreeMenu = null;
            SelectedLvmNode = null;
        }

        /// <summary>
        /// Loads one project's model tree. With clearCache=true (the default) old nodes are dropped
        /// first, so node keys from the previous project do not carry over.
        /// </summary>
        public void LoadTreeMenu(int projectid, bool clearCache = true)
        {
            if (clearCache)
                ClearCache();

            long userId = AppData.MyInfo.id;
            ResultEntity result = null;
            result = BdipApi.GetUserProjectModelTree(userId, projectid);
            List<TreeMenuEntity> treeMenuEntityList = null;
            if (result.ReadIsOk())
            {
                treeMenuEntityList = JsonHelper.Deserialize<List<TreeMenuEntity>>(result.data);
            }
            BindTreeMenu(treeMenuEntityList, null);
        }

        /// <summary>
        /// Builds root nodes from whichever list is not null; the project path passes the first
        /// list and the cloud path the second. Both may be null, and then the tree shows nothing.
        /// </summary>
        private void BindTreeMenu(List<TreeMenuEntity> treeMenuList, List<ModelTreeEntity> modelTreeList)
        {
            List<PropertyNodeItem> treeData = new List<PropertyNodeItem>();
            if (treeMenuList != null)
            {
                foreach (TreeMenuEntity treeMenu in treeMenuList)
                {
                    PropertyNodeItem node = BuildTreeNode(treeMenu, null, null);
                    treeData.Add(node);
                }
            }
            if (modelTreeList != null)
            {
                foreach (ModelTreeEntity modelTree in modelTreeList)
                {
                    PropertyNodeItem node = BuildTreeNode(null, modelTree, null);
                    treeData.Add(node);
                }
            }
            // Clearing ItemsSource before assigning the new list makes the TreeView drop its old
            // item containers and build the tree again from the new roots.
            modelTreeView.ItemsSource = null;
            modelTreeView.ItemsSource = treeData;
        }
        /// <summary>
        /// Builds one node and its whole subtree recursively. Callers pass exactly one of treeMenu
        /// or modelTreeEntity, plus the parent node or null for a root. Each node is added to
        /// TreeNodeData (or its entry replaced) and is reused from TreeMenuNodes when its key
        /// already exists. It is then attached under parentNode, and its children are built with
        /// the node as their parent.
        /// </summary>
        private PropertyNodeItem BuildTreeNode(TreeMenuEntity treeMenu, ModelTreeEntity modelTreeEntity, PropertyNodeItem parentNode)
        {
            string key = null;
            string text = null;
            PropertyNodeItem node = null;
            #region 加载旧版本树节点
            if (treeMenu != null)
            {
                // Key example: id 12 gives "treeid:12". Old-style folder names are shown in
                // brackets, so "Floor" becomes "[Floor]".
                key = "treeid:" + treeMenu.id ?? "";
                text = "[" + treeMenu.name + "]";
                if (TreeNodeData.ContainsKey(key))
                {
                    TreeNodeData[key] = treeMenu;
                }
                else
                {
                    TreeNodeData.Add(key, treeMenu);
                }
                // A reused node keeps its identity and only has its name and display text
                // refreshed. ProjectInfo is set only when the node is first created.
                if (TreeMenuNodes.ContainsKey(key))
                {
                    node = TreeMenuNodes[key];
                    node.Name = key;
                    node.DisplayName = text;
                }
                else
                {
                    node = new PropertyNodeItem();
                    node.Name = key;
                    node.DisplayName = text;
                    node.ProjectInfo = SelectedProjectInfo;
                    TreeMenuNodes.Add(key, node);
                }
                node.TreeMenuEntityData = treeMenu;
                if (parentNode != null)
                {
                    node.Parent = parentNode;
                    parentNode.Children.Add(node);
                }

                // Subfolders recurse with this node as their parent, so the depth of the tree
                // follows the depth of subTreeMenu.
                if (treeMenu.subTreeMenu != null && treeMenu.subTreeMenu.Count > 0)
                {
                    foreach (TreeMenuEntity subTreeMenu in treeMenu.subTreeMenu)
                    {
                        BuildTreeNode(subTreeMenu, null, node);
                    }
                }
                // Model leaves under an old-style folder are built by BuildTreeEndNode and keyed
                // by both tree id and lvm id.
                if (treeMenu.subLvmNodes != null && treeMenu.subLvmNodes.Count > 0)
                {
                    foreach (LvmNodeEntity lvmNode in treeMenu.subLvmNodes)
                    {
                        BuildTreeEndNode(lvmNode, null, node);
                    }
                }
            }
            #endregion
            #region 加载树节点
            if (modelTreeEntity != null)
            {
                key = "treeid:" + modelTreeEntity.id ?? "";
                // Model nodes show their plain name and folders are bracketed. A folder named "A"
                // shows as "[A]"; a model named "A" shows as "A".
                if (modelTreeEntity.ReadIsModeNode())
                {
                    text = modelTreeEntity.nodeName;
                }
                else
                {
                    text = "[" + modelTreeEntity.nodeName + "]";
                }

                if (TreeNodeData.ContainsKey(key))
                {
                    TreeNodeData[key] = modelTreeEntity;
                }
                else
                {
                    TreeNodeData.Add(key, modelTreeEntity);
                }

                if (TreeMenuNodes.ContainsKey(key))
                {
                    node = TreeMenuNodes[key];
                    node.Name = key;
                    node.DisplayName = text;
                }
                else
                {
                    node = new PropertyNodeItem();
                    node.Name = key;
                    node.DisplayName = text;
                    TreeMenuNodes.Add(key, node);
                }
                node.ModelTreeEntityData = modelTreeEntity;
                if (parentNode != null)
                {
                    node.Parent = parentNode;
                    parentNode.Children.Add(node);
                }

                // Child entries recurse the same way, so FeachSelectedModelFolder can later step
                // from a model node up to its folder through Parent.
                if (modelTreeEntity.childTreeModel != null && modelTreeEntity.childTreeModel.Count > 0)
                {
                    foreach (ModelTreeEntity childTreeModel in modelTreeEntity.childTreeModel)
                    {
                        BuildTreeNode(null, childTreeModel, node);
                    }
                }
            }
            #endregion
            return node;
        }
        /// <summary>
        /// Builds a leaf for one LvmNodeEntity. The key joins the tree id and the lvm id; for
        /// example treeid 3 and id 7 give "treeid:3-lvmid:7". The node is attached under parentNode
        /// and returned.
        /// </summary>
        private PropertyNodeItem BuildTreeEndNode(LvmNodeEntity lvmNode, ModelTreeEntity modelTreeEntity, PropertyNodeItem parentNode)
        {
            string key = null;
            string text = null;
            // This fresh node is replaced by the cached one when the key is already in
            // TreeMenuNodes.
            PropertyNodeItem node = new PropertyNodeItem();

            key = "treeid:" + lvmNode.treeid + "-lvmid:" + lvmNode.id ?? "";
            text = lvmNode.name;
            if (TreeNodeData.ContainsKey(key))
            {
                TreeNodeData[key] = lvmNode;
            }
            else
            {
                TreeNodeData.Add(key, lvmNode);
            }

            if (TreeMenuNodes.ContainsKey(key))
            {
                node = TreeMenuNodes[key];
                node.Name = key;
                node.DisplayName = text;
            }
            else
            {
                // A new leaf whose entity reports a local 3D svf URL gets "（+）" after its name, so
                // "Plan" shows as "Plan（+）".
                if (lvmNode.HasLocal3dsvfFullUrl())
                {
                    text += "（+）";
                }
                node = new PropertyNodeItem();
                node.Name = key;
                node.DisplayName = text;
                node.ProjectInfo = SelectedProjectInfo;
                node.LvmNodeEntityData = lvmNode;
                node.ModelTreeEntityData = modelTreeEntity;
                TreeMenuNodes.Add(key, node);
            }
            if (parentNode != null)
            {
                node.Parent = parentNode;
                parentNode.Children.Add(node);
            }
            return node;
        }

        /// <summary>
        /// Any change of tree selection works out the target folder again and updates the Run
        /// button.
        /// </summary>
        private void modelTreeView_SelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            FeachSelectedModelFolder();
            RefreshUIButton();
        }

        /// <summary>
        /// Selecting a project loads its tree and stores its id as text in AppData.projectid, which
        /// the offline folder JSON uses. isClickProjectInfo is set so the folder picker knows a
        /// project has been chosen.
        /// </summary>
        private void listBoxProjectInfo_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SelectedProjectInfo = listBoxProjectInfo.SelectedItem as ProjectInfoEntity;
            if (SelectedProjectInfo != null)
            {
                LoadTreeMenu(SelectedProjectInfo.id);
                AppData.projectid = SelectedProjectInfo.id.ToString();

                #region 当选择完项目之后，发现按钮变灰
                // In folder mode, Run is turned on here as soon as there is path text, without
                // checking SelectedModelFolder. In file mode the button keeps its state until
                // RefreshUIButton runs.
                string modelFileDir = txtSelectDwgModelFile.Text.Trim();
                if ("ClickFolder" == AppData.FolderOrFiles)
                {
                    if (string.IsNullOrEmpty(modelFileDir))
                    {
                        this.btnRun.Selected = false;
                    }
                    else
                    {
                        this.btnRun.Selected = true;
                    }
                }
                #endregion

                AppData.isClickProjectInfo = true;
            }
        }

        /// <summary>
        /// Turns the selected tree item into a folder node. In cloud mode a model node
        /// (ReadIsModeNode) is swapped for its Parent; in project mode a leaf that carries
        /// LvmNodeEntityData is swapped for its Parent. With nothing selected, SelectedModelFolder
        /// keeps its previous value. A root-level leaf has no Parent, which makes it null.
        /// </summary>
        public void FeachSelectedModelFolder()
        {
            PropertyNodeItem node = (PropertyNodeItem)modelTreeView.SelectedItem;
            if (node != null)
            {
                if (AppData.IsApiKind2Cloud)
                {
                    if (node != null && node.ModelTreeEntityData != null)
                    {
                        if (node.ModelTreeEntityData.ReadIsModeNode())
                        {
                            node = node.Parent;
                        }
                    }
                    SelectedModelFolder = node;
                }
                else
                {
                    if (node.LvmNodeEntityData != null)
                    {
                        node = node.Parent;
                    }
                    SelectedModelFolder = node;
                }
            }
        }
        #region 图纸转换
        /// <summary>
        /// Runs on the worker thread. It shows the mask through the dispatcher, calls
        /// DwgModelService.DwgModels with the config that GeneralCommandArguments filled in, and on
        /// success reloads the tree on the UI thread. Progress arrives separately through the
        /// service's event.
        /// </summary>
        private void backgroundWorkerDwgModel_DoWork(object sender, DoWorkEventArgs e)
        {
            App.Current.Dispatcher.Invoke(new System.Action(() =>
            {
                maskGrid.Visibility = Visibility.Visible;
                maskGridProgress.Content = "";
                fontsManager.Content = "";
            }));
            // Publish结果
            ResultEntity resultEntity = null;
            #region 模型发布
            if (SelectedModelFolder != null)
            {
                // The target folder id comes from the node. Without a selected folder, "0" is sent
                // as the parent id.
                resultEntity = DwgModelService.Instance.DwgModels(AppConfigInstance, SelectedProjectInfo, SelectedModelFolder.ModelTreeMenuId, "");
            }
            else
            {
                resultEntity = DwgModelService.Instance.DwgModels(AppConfigInstance, SelectedProjectInfo, "0" ,"");
            }
            #endregion

            // After a successful run the tree is reloaded so new models appear. The cloud tree
            // keeps its node cache (LoadUserModelTree(false)), while a project tree is reloaded
            // with its cache cleared.
            App.Current.Dispatcher.Invoke(new System.Action(() =>
            {
                if (resultEntity.ReadIsOk())
                {
                    if (AppData.IsApiKind2Cloud)
                    {
                        LoadUserModelTree(false);
                    }
                    else
                    {
                        if (SelectedProjectInfo != null)
                        {
                            LoadTreeMenu(SelectedProjectInfo.id);
                        }
                    }
                }
            }));
        }

        private void backgroundWorkerDwgModel_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {

        }

        private void btnAddModel_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {

        }

        /// <summary>
        /// Works out the target from the current tree selection again and updates Run; it does the
        /// same as a selection change.
        /// </summary>
        private void btnSetTargetModelTreeMenu_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            FeachSelectedModelFolder();
            RefreshUIButton();
        }

        /// <summary>
        /// Run is marked Selected only when the path box has text after trimming and a target
        /// folder is set. btnUploadRun checks this flag before doing anything.
        /// </summary>
        private void RefreshUIButton()
        {
            //载入路径
            string modelFileDir = txtSelectDwgModelFile.Text.Trim();
            if (string.IsNullOrEmpty(modelFileDir) || SelectedModelFolder == null)
            {
                this.btnRun.Selected = false;
            }
            else
            {
                this.btnRun.Selected = true;
            }
        }

        /// <summary>
        /// Gate in front of the upload. The reminder cache file holds at most one object,
        /// {"isCheck":..,"dateTime":"yyyy-MM-dd"}, written by radioImg_MouseLeftButtonDown. The
        /// upload starts directly only when the stored date is within 7 days and isCheck is "true".
        /// Otherwise the reminder panel is shown, and btnKnow_MouseLeftButtonDown continues the
        /// upload from there.
        /// </summary>
        private void btnRun_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            //判断开源授权时间
            JArray jsonRemindSevenDay = new JArray();
            string dateTimeStr = AppData.GetNetDateTime();
            // Prefers the network date and falls back to the local clock when it is empty. The
            // result is reduced to a yyyy-MM-dd text, so the time of day plays no part in the day
            // count.
            string dateTimeStrNow = (string.IsNullOrEmpty(dateTimeStr) ? DateTime.Now : Convert.ToDateTime(dateTimeStr)).ToString("yyyy-MM-dd");
            //获取当前时间与C:\isRemindSevenDay\isRemindSevenDay.cache文件  保存时间，判断是否要弹窗
            string pathsIsRemindSevenDay = @"C:\isRemindSevenDay";//保存目录
            if (!Directory.Exists(pathsIsRemindSevenDay))
            {
                //CreateFolder：按指定路径创建目录，不管路径下的子目录是否存在，都会创建。若指定目录存在，也不会抛出异常。
                Directory.CreateDirectory(pathsIsRemindSevenDay);
            }
            //isRemindSevenDay.cache    不存在就创建
            string IsRemindSevenDayPath = pathsIsRemindSevenDay + "\\isRemindSevenDay.cache";
            // File.Create returns an open stream; disposing it at once leaves an empty file that
            // the read below can open.
            if (!File.Exists(IsRemindSevenDayPath))
            {
                File.Create(IsRemindSevenDayPath).Dispose();
            }
            //读取isRemindSevenDay.cache   JsonHelper
            string resultRemintJson2 = FileAccessHelper.ReaderTxtFile(IsRemindSevenDayPath);
            // Wrapping the content in brackets turns it into an array. An empty file becomes "[]"
            // with Count 0, which takes the else branch and shows the reminder.
            string resultRemintJson3 = "[" + resultRemintJson2 + "]";
            jsonRemindSevenDay = (JArray)JsonConvert.DeserializeObject(resultRemintJson3);
            if (jsonRemindSevenDay.Count > 0)
            {
                //假如当前时间与isRemindSevenDay.json时间相差超过7天   弹窗
                //获取isRemindSevenDay文件存储的时间
                for (int i = 0; i < jsonRemindSevenDay.Count; i++)
                {
                    string dateTimeFile = jsonRemindSevenDay[i]["dateTime"].ToString();
                    string isCheckFile = jsonRemindSevenDay[i]["isCheck"].ToString();
                    DateTime dateTimeNow = Convert.ToDateTime(dateTimeStrNow);
                    DateTime dateTimeOld = Convert.ToDateTime(dateTimeFile);
                    // TimeSpan.Days can be negative when the stored date lies ahead. Removing the
                    // "-" gives the size of the gap either way, so -9 becomes 9.
                    string dayNumber = (dateTimeNow - dateTimeOld).Days.ToString();
                    if (dayNumber.Contains("-"))
                    {
                        dayNumber = dayNumber.Replace("-", "");
                    }
                    int dayNumberInt = int.Parse(dayNumber);
                    // Only a gap of more than 7 days counts; a gap of exactly 7 still counts as
                    // within the window.
                    if (dayNumberInt > 7)
                    {
                        remindSevenDays.Visibility = Visibility.Visible;
                        radioImg.Source = ResourceDefine.取消单选框;
                        dwgRemintImage.Source = ResourceDefine.红色感叹号;
                        // Emptying the file means the next Run click takes the empty-file branch
                        // and shows the reminder, until radioImg writes a new object.
                        FileAccessHelper.WriteTxtFile("", IsRemindSevenDayPath);
                        if (AppData.IsApiKind2Cloud)
                        {
                            // The reminder panel uses a left offset of 320 in cloud mode and 120
                            // otherwise.
                            remindSevenDays.Margin = new Thickness(320, 44, 172, 60);
                        }
                        else
                        {
                            remindSevenDays.Margin = new Thickness(120, 44, 172, 60);
                        }
                    }
                    else
                    {
                        //假如当前时间与isRemindSevenDay.json时间相差小于等于7天   不弹窗
                        if (isCheckFile == "false")
                        {
                            remindSevenDays.Visibility = Visibility.Visible;
                            radioImg.Source = ResourceDefine.取消单选框;
                            dwgRemintImage.Source = ResourceDefine.红色感叹号;
                            if (AppData.IsApiKind2Cloud)
                            {
                                remindSevenDays.Margin = new Thickness(320, 44, 172, 60);
                            }
                            else
                            {
                                remindSevenDays.Margin = new Thickness(120, 44, 172, 60);
                            }
                        }
                        else
                        {
                            remindSevenDays.Visibility = Visibility.Collapsed;
                            // This is the only branch of the check that starts the upload without
                            // going through the reminder panel.
                            btnUploadRun();
                        }
                    }
                }
            }
            else
            {
                // An empty cache file, on first use or after the 7-day clear, always shows the
                // reminder.
                remindSevenDays.Visibility = Visibility.Visible;
                radioImg.Source = ResourceDefine.取消单选框;
                dwgRemintImage.Source = ResourceDefine.红色感叹号;
                if (AppData.IsApiKind2Cloud)
                {
                    remindSevenDays.Margin = new Thickness(320, 44, 172, 60);
                }
                else
                {
                    remindSevenDays.Margin = new Thickness(120, 44, 172, 60);
                }
            }
        }
        /// <summary>
        /// Starts a run. The &amp;&amp; chain stops early, so the license panel can appear without
        /// the permission call being made. The two cloud BdipCode values go to the cloud service
        /// path. All other codes build the offline folder tree first when a folder was picked, and
        /// then start the worker.
        /// </summary>
        private void btnUploadRun()
        {
            AppData.selectAllById();
            if (btnRun.Selected && checkLicense() && checkUploadPermit())
            {
                string bdipCode = AppData.BdipCode.ToString();
                //转换相关操作
                //dwg云服务

                if ("CloudBdipA".Equals(bdipCode) || "MyCloudBdip".Equals(bdipCode))
                {
                    // When AppData.isTransformationModel is "false", the authorized-time panel is
                    // shown and the arguments are prepared, but the worker is not started.
                    if ("false".Equals(AppData.isTransformationModel))
                    {
                        authorizedTimeGrid.Visibility = Visibility.Visible;
                        AuhthorizedTimeFormItem.LoadAuthorizedTimeInfo(true);
                        GeneralCommandArguments();
                    }
                    else
                    {
                        GeneralCommandArguments();
                        backgroundWorkerDwgModel.RunWorkerAsync();
                    }
                }
                else
                {
                    //dwg离线客户端上传
                    string uuid = Guid.NewGuid().ToString("N");
                    string strFolder = "";
                    //将数组初始化
                    AppData.rootStr = "";
                    // These shared collections are reset for each run so that getFolderTree and
                    // createFolder work only on folders and files from this run.
                    AppData.jsonFolder = new JArray();
                    AppData.jsonFiles = new JArray();
                    AppData.FileList = new Dictionary<string, long>();
                    JArray jsonTreeMenu = new JArray();
                    //遍历文件夹
                    //获取所有的文件夹目录,将目录作为json文件参数上传
                    if ("ClickFolder" == AppData.FolderOrFiles)
                    {
                        DirectoryInfo folder = new DirectoryInfo(AppData.path);//文件夹.Name
                        if (SelectedModelFolder != null)
                        {
                            // Builds the root folder object by joining strings. type "0" marks a
                            // folder, and fid is the target node's id or "0" for the top level.
                            // folder.Name is inserted without escaping, so the parse below depends
                            // on the name having no quote or backslash.
                            strFolder = "{\"id\":\"" + uuid + "\",\"name\":\"" + folder.Name + "\",\"fid\":\"" + SelectedModelFolder.ModelTreeMenuId + "\",\"type\":\"0\",\"projectid\":\"" + AppData.projectid + "\"}";
                        }
                        else
                        {
                            strFolder = "{\"id\":\"" + uuid + "\",\"name\":\"" + folder.Name + "\",\"fid\":\"0\",\"type\":\"0\",\"projectid\":\"" + AppData.projectid + "\"}";
                        }
                        JObject jsonObj = (JObject)JsonConvert.DeserializeObject(strFolder);
                        jsonTreeMenu.Add(jsonObj);
                        AppData.jsonFolder.Add(jsonObj);
                        // The root object's JSON text, Base64-encoded, goes to CreateTreeMenuGroup
                        // as its own argument alongside the full folder list.
                        AppData.rootStr = ToBase64String(strFolder);
                        // Adds every subfolder and DWG file under the picked folder, with each
                        // item's fid pointing at its parent's new id.
                        jsonTreeMenu = getFolderTree(jsonTreeMenu, folder, jsonObj);
                        if (AppData.jsonFolder != null)
                        {
                            // Posts the folder list (without the files) so the server creates the
                            // matching tree folders before the conversion runs.
                            createFolder(AppData.path, AppData.rootStr);
                        }
                    }  //读取文件夹树状结构:1.文件夹id、文件夹名称、文件夹父id、文件：子文件（dwg） 文件夹id、文件夹名称、文件夹父id、文件夹id等....
                    //调用模型上传方法
                    GeneralCommandArguments();
                    backgroundWorkerDwgModel.RunWorkerAsync();
                }
            }
        }

        /// <summary>
        /// Only events whose code starts with "trans_model_dwg_" change the mask; any other code
        /// returns at once. For languages other than zh-CN and en-US the message stays null and the
        /// label keeps its old text. IsShowMaskAlways is true while start or doing events arrive
        /// and false after success or fail, which controls whether a click can close the mask.
        /// </summary>
        private void ShowDwgModelProgress(string eventCode, bool showOrHide, ModelData modelData)
        {
            if (!eventCode.StartsWith("trans_model_dwg_"))
                return;

            string message = null;
            switch (eventCode)
            {
                case "trans_model_dwg_start":
                    fontsManager.Visibility = Visibility.Visible;
                    if (App.Language.Equals("zh-CN"))
                    {
                        message = "模型轻量化开始...";
                    }
                    if (App.Language.Equals("en-US"))
                    {
                        message = "Start model translating...";
                    }
                    maskProcess.Background = ResourceDefine.状态_白色;
                    IsShowMaskAlways = true;
                    break;
                case "trans_model_dwg_doing":
                    if (App.Language.Equals("zh-CN"))
                    {
                        message = "模型轻量化中...";
                    }
                    if (App.Language.Equals("en-US"))
                    {
                        message = "In model translating...";
                    }
                    maskProcess.Background = ResourceDefine.状态_白色;
                    IsShowMaskAlways = true;
                    break;
                case "trans_model_dwg_success":
                    fontsManager.Visibility = Visibility.Collapsed;
                    // The success list is read here but not used further in this branch.
                    var sucessList = modelData.SucessList;
                    if (App.Language.Equals("zh-CN"))
                    {
                        message = "模型轻量化成功，正在后台上传";
                    }
                    if (App.Language.Equals("en-US"))
                    {
                        message = "The model is translating successfully and is uploaded in the background";
                    }
                    // After success the path box is emptied, so RefreshUIButton will turn Run off
                    // until new files are picked.
                    this.txtSelectDwgModelFile.Text = string.Empty;
                    maskProcess.Background = ResourceDefine.状态_绿色;
                    IsShowMaskAlways = false;
                    break;
                case "trans_model_dwg_fail":

                    if (App.Language.Equals("zh-CN"))
                    {
                        AppData.isShowFailInfo = true;
                        failMark.Source = ResourceDefine.上传失败_感叹号;
                        List<ProjectModelVto> projectModelVtoList = new List<ProjectModelVto>();
                        // Each failed path becomes a grid row named after the text following its
                        // last backslash, so "x\y\b.dwg" gives "b.dwg". A path without a backslash
                        // gives LastIndexOf -1, and the whole string is kept.
                        foreach (var sucessItem in modelData.FailList)
                        {
                            int ind = sucessItem.LastIndexOf("\\");
                            string sucessModelName = sucessItem.Substring(ind + 1);
                            ProjectModelVto sucessProjectModelVto = new ProjectModelVto() { lvmname = sucessModelName, url = sucessItem };
                            projectModelVtoList.Add(sucessProjectModelVto);
                        }
                        dataGrid.ItemsSource = projectModelVtoList;
                        message = string.Format("模型轻量化失败(成功{0},失败{1})，请重试", modelData.SuccessCount, modelData.FailCount);
                    }
                    if (App.Language.Equals("en-US"))
                    {
                        message = string.Format("Model translating failed(success {0}, fail {1}), please try again", modelData.SuccessCount, modelData.FailCount);
                    }
                    // After a failure the path box is filled with the failed files, so a retry
                    // works on those files.
                    this.txtSelectDwgModelFile.Text = modelData.FailListStr;
                    maskProcess.Background = ResourceDefine.状态_红色;
                    IsShowMaskAlways = false;
                    break;
            }

            // Instance_OnClickMouse passes true, so every trans event from the service shows the
            // mask.
            maskGrid.Visibility = showOrHide ? Visibility.Visible : Visibility.Collapsed;

            if (message != null)
            {
                maskGridProgress.Content = message;
            }

            // The bar's width is a share of the box's width. For example, with ActualWidth 400 and
            // Percent 25 the width is 400 * 25 / 100 = 100.
            maskProcess.Width = maskBox.ActualWidth * modelData.Percent / 100;
        }

        /// <summary>
        /// Cloud mode needs no permission check. Otherwise the selected project's id is turned into
        /// text, and a missing project gives null, which the overload rejects without a message.
        /// </summary>
        private bool checkUploadPermit()
        {
            if (AppData.IsApiKind2Cloud)
            {
                return true;
            }
            else
            {
                string projectId = SelectedProjectInfo == null ? null : SelectedProjectInfo.id + "";

                return checkUploadPermit(projectId, AppData.MyInfo.id);
            }
        }

        /// <summary>
        /// Asks the server for the global "create" authority on the project and reads bePermit from
        /// the result. A failed call leaves isPermit false, and the error box is shown the same way
        /// as for an explicit denial.
        /// </summary>
        private bool checkUploadPermit(string projectid, long userid)
        {
            if (string.IsNullOrEmpty(projectid))
                return false;
            if (AppData.IsApiKind2Cloud)
            {
                return true;
            }
            bool isPermit = false;
            ResultEntity result = BdipApi.ModelAuthority_selectGlobalAuthority(projectid, userid, "create", "1");
            if (result.ReadIsOk())
            {
                ModelAuthorityEntity modelAuthority = JsonHelper.Deserialize<ModelAuthorityEntity>(result.data);
                isPermit = modelAuthority.bePermit;
            }
            if (!isPermit)
            {
                string tip = "";
                if (App.Language.Equals("zh-CN"))
                {
                    tip = "你无权上传模型到该项目";
                }
                if (App.Language.Equals("en-US"))
                {
                    tip = "You have no right to upload the model to the project.";
                }
                MessageBoxHelper.ShowMessageBox(string.Empty, tip, System.Windows.Forms.MessageBoxIcon.Error);
            }
            return isPermit;
        }

        /// <summary>
        /// A missing or not-activated license opens the license panel and blocks the upload. The
        /// panel's cancel command hides it again through licenseFormItem_OnClickMouse.
        /// </summary>
        private bool checkLicense()
        {
            Obmevan.Libs.License.Types.LicenseInfo licenseInfo = BimDwgApp.GetLicenseInfo();
            if (licenseInfo == null || !licenseInfo.IsActivated)
            {
                licenseGrid.Visibility = Visibility.Visible;
                licenseFormItem.LoadAuthorLicenseInfo(true);
                return false;
            }
            return true;
        }
        #endregion

        /// <summary>
        /// Typing in the path box updates the Run state on each change.
        /// </summary>
        private void txtDwgNewModelName_TextChanged(object sender, TextChangedEventArgs e)
        {
            RefreshUIButton();
        }

        /// <summary>
        /// While failure details are flagged, a click keeps the mask open. Otherwise the mask
        /// closes only when no conversion is in progress.
        /// </summary>
        private void maskGrid_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (AppData.isShowFailInfo)
            {
                maskGrid.Visibility = Visibility.Visible;
            }
            else
            {
                if (!IsShowMaskAlways)
                {
                    maskGrid.Visibility = Visibility.Collapsed;
                }
            }
        }
        /// <summary>
        /// True when an entry of that type exists and is Selected. Enabled is not checked here.
        /// </summary>
        private bool IsAllowFeature(FeatureType feature)
        {
            return Features.Any(x => x.Type == feature && x.Selected);
        }
        private void SetAllowFeature(FeatureType feature)
        {
            var item = Features.FirstOrDefault(x => x.Type == feature);
            item?.ChangeSelected(Features, true);
        }
        /// <summary>
        /// An unknown feature type finds no entry and does nothing, because of the null-conditional
        /// call.
        /// </summary>
        private void SetFeature(FeatureType featureType, bool selected)
        {
            var item = Features.FirstOrDefault(x => x.Type == featureType);
            item?.ChangeSelected(_Features, selected);
        }
        /// <summary>
        /// Turns the UI state into config for the run. 2D checked gives export2D only, 3D checked
        /// gives export3D only, and neither checked (the All mode) gives both. The leaflet follows
        /// its check box except in 3D mode, where it is forced off. Thumbnail and models DB are
        /// always on. Returns true when the trimmed input path is not empty.
        /// </summary>
        private bool GeneralCommandArguments()
        {
            if (rbMode2D.IsChecked.GetValueOrDefault())
            {
                SetFeature(FeatureType.export2D, true);
                SetFeature(FeatureType.export3D, false);
                SetFeature(FeatureType.generateLeaflet, cbGenerateLeaflet.IsChecked.GetValueOrDefault());
            }
            else if (rbMode3D.IsChecked.GetValueOrDefault())
            {
                SetFeature(FeatureType.export2D, false);
                SetFeature(FeatureType.export3D, true);
                SetFeature(FeatureType.generateLeaflet, false);
            }
            else
            {
                SetFeature(FeatureType.export2D, true);
                SetFeature(FeatureType.export3D, true);
                SetFeature(FeatureType.generateLeaflet, cbGenerateLeaflet.IsChecked.GetValueOrDefault());
            }

            SetFeature(FeatureType.includeInvisibleLayers,
                cbIncludeInvisibleLayers.IsChecked.GetValueOrDefault());
            SetFeature(FeatureType.includeLayouts,
                cbIncludeLayouts.IsChecked.GetValueOrDefault());
            SetFeature(FeatureType.generateThumbnail,
               true);
            SetFeature(FeatureType.generateModelsDb,
               true);

            // Holds the text from the path box, which for several files is a list of paths with a
            // trailing comma. The individual paths are in InputFilesPath, which the pickers set.
            AppConfigInstance.Local.InputFilePath = txtSelectDwgModelFile.Text.Trim();
            AppConfigInstance.Local.LastTargetPath = "F:\\模型\\dwg\\";
            // Only entries that are both Selected and Enabled reach the config, in the order of
            // the Features list.
            AppConfigInstance.Local.Features = Features.Where(x => x.Selected && x.Enabled).Select(x => x.Type).ToList();

            return !string.IsNullOrEmpty(AppConfigInstance.Local.InputFilePath);
        }

        /// <summary>
        /// Opens the license panel on request, the same way checkLicense does when the license is
        /// not activated.
        /// </summary>
        private void btnLicenseInfo_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            licenseGrid.Visibility = Visibility.Visible;
            licenseFormItem.LoadAuthorLicenseInfo(true);
        }
        private void licenseFormItem_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            switch (eventCode)
            {
                case "command_cancel":
                    licenseGrid.Visibility = Visibility.Collapsed;
                    break;
            }
        }

        /// <summary>
        /// 字体库管理按钮
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnFontFactory_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            #region 不显示下载界面弹窗，点击按钮打开文件存放的地方

            // Makes sure the fonts folder exists and opens Explorer with a .txt path inside it
            // selected. The text file itself is not created here.
            try
            {
                string currentPath = DriverUtil.PragramData_RenreVia_BimEngineDwg_CLI_Fonts;
                FileAccessHelper.CreateDirectory(currentPath);
                string downLoadFilesPath = currentPath + "\\打开下载更多字体文件....txt";
                System.Diagnostics.Process.Start("explorer.exe", "/select,\"" +
                                                       $"{downLoadFilesPath}\\\"");
            }
            catch (Exception ex)
            {
                // Only the stack trace is logged; the user sees nothing when this fails.
                LogService.LogDay(
                    ex.StackTrace
                    );
            }

            #endregion
        }

        private void btnDwgVideo_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            System.Windows.Navigation.NavigationWindow nav = new System.Windows.Navigation.NavigationWindow();
            // BrowserHelper reports whether the browser opened. The failure message is given only
            // in Chinese or English.
            bool isOpenBrower = BrowserHelper.OpenBrowserUrl(AppData.HelpVideoUrlDwgModel);
            if (!isOpenBrower)
            {
                if (App.Language.Equals("zh-CN"))
                {
                    MessageBoxHelper.ShowMessageBoxSystem("浏览器打开失败");
                }
                if (App.Language.Equals("en-US"))
                {
                    MessageBoxHelper.ShowMessageBoxSystem("Browser failed to open");
                }
            }
        }

        /// <summary>
        /// File mode. Clearing AppData.jsonFolder and setting FolderOrFiles to "ClickFiles" makes
        /// btnUploadRun skip the folder-tree upload. isClickBrowser is true only when exactly one
        /// file is picked.
        /// </summary>
        private void btnSelectDwgModelFile_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            AppData.jsonFolder = null;
            AppData.FolderOrFiles = "ClickFiles";
            if (openFileDialog1.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                string selectFiles = string.Empty;
                if (openFileDialog1.FileNames != null && openFileDialog1.FileNames.Length > 0)
                {
                    if (openFileDialog1.FileNames.Length > 1)
                    {
                        AppData.isClickBrowser = false;
                    }
                    else
                    {
                        AppData.isClickBrowser = true;
                    }
                    foreach (var item in openFileDialog1.FileNames)
                    {
                        // Each path is followed by ", ", so two files give "a.dwg, b.dwg, ", with
                        // a trailing separator.
                        selectFiles = selectFiles + item + ", ";
                    }
                }
                txtSelectDwgModelFile.Text = openFileDialog1.FileName;
                // The box ends up showing the joined list of all picked files.
                txtSelectDwgModelFile.Text = selectFiles;
                AppConfigInstance.Local.InputFilesPath = openFileDialog1.FileNames;
                RefreshUIButton();
            }
        }

        /// <summary>
        /// Folder mode. GetFile collects every DWG file under the folder, at any depth, with its
        /// size. The box shows the paths joined by "," with no space, and the config gets the path
        /// array. Outside cloud mode, Run needs both path text and an earlier project pick
        /// (isClickProjectInfo).
        /// </summary>
        private void btnSelectDwgModelFolder_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            Dictionary<string, long> dic = new Dictionary<string, long>();
            if (openFolderDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                string selectFolders = string.Empty;
                var path = openFolderDialog.SelectedPath;
                AppData.path = path;
                List<string> listInputFilePath = new List<string>();
                // An empty folder gives an empty dictionary, so the text is empty and Run is
                // turned off.
                dic = GetFile(path, dic);
                if (dic.Count > 0)
                {
                    if (dic.Count > 1)
                    {
                        AppData.isClickBrowser = false;
                    }
                    else
                    {
                        AppData.isClickBrowser = true;
                    }
                    foreach (KeyValuePair<string, long> kvp in dic)
                    {
                        //kvp.Value 为文件路径大小
                        Console.WriteLine(kvp.Key + kvp.Value);
                        selectFolders = selectFolders + kvp.Key + ",";
                        listInputFilePath.Add(kvp.Key);
                    }
                }
                txtSelectDwgModelFile.Text = selectFolders;
                AppConfigInstance.Local.InputFilesPath = listInputFilePath.ToArray();
                if (AppData.IsApiKind2Cloud)
                {
                    RefreshUIButton();
                }
                else
                {
                    //载入路径
                    string modelFileDir = txtSelectDwgModelFile.Text.Trim();
                    if (string.IsNullOrEmpty(modelFileDir))
                    {
                        this.btnRun.Selected = false;
                    }
                    else
                    {
                        if (!AppData.isClickProjectInfo)
                        {
                            this.btnRun.Selected = false;
                        }
                        else
                        {
                            this.btnRun.Selected = true;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Walks the folder depth-first and adds each *.dwg full path with its byte size to the
        /// dictionary it is given, which it returns. The result builds up in the passed dictionary,
        /// while each nested call replaces AppData.FileList with a new empty dictionary and sets
        /// FolderOrFiles to "ClickFolder".
        /// </summary>
        public Dictionary<string, long> GetFile(string path, Dictionary<string, long> FileList)
        {
            string uuid = Guid.NewGuid().ToString("N");
            AppData.FileList = new Dictionary<string, long>();
            AppData.FolderOrFiles = "ClickFolder";
            DirectoryInfo folder = new DirectoryInfo(path);
            FileInfo[] file = folder.GetFiles();
            DirectoryInfo[] subFolder = folder.GetDirectories();
            #region 需要改文件后缀类型
            foreach (FileInfo f in folder.GetFiles("*.dwg"))
            {
                long fsize = f.Length;
                // Full paths are unique, so Add does not hit a duplicate key during one walk.
                FileList.Add(f.FullName, fsize);
            }
            #endregion
            foreach (DirectoryInfo fl in subFolder)
            {
                GetFile(fl.FullName, FileList);
            }
            return FileList;
        }

        /// <summary>
        /// 显示选择的文件树状结构，为上传做铺垫       树状结构+文件
        /// </summary>
        /// <param name="jsonArr">需要返回一个数组</param>
        /// <param name="folder">文件夹</param>
        /// <param name="jsonObj">上级文件夹节点</param>
        public JArray getFolderTree(JArray jsonArr, DirectoryInfo folder, JObject jsonObj)  //需要传的参数：文件夹父级Id
        {
            // The parent's id and project id are taken from jsonObj. Both stay empty when jsonObj
            // has no properties, and then the children get an empty fid.
            string projectid = "";//暂时为项目Id
            string parentId = "";//暂时为父文件夹Id

            //获取上级文件夹的参数
            if (jsonObj.Count > 0)
            {
                parentId = jsonObj["id"].ToString();  //当前文件夹Id
                projectid = jsonObj["projectid"].ToString();  //项目Id
            }
            DirectoryInfo[] subFolder = folder.GetDirectories();  //子文件夹(零时存放)
            #region 获取树结构    遍历每层的数据，通过GUID的方式添加
            //添加对应文件夹树状结构节点
            foreach (DirectoryInfo fl in subFolder)
            {
                // Every subfolder and file gets a new GUID. Ids are new on every upload, so
                // nothing ties them to an earlier run.
                string uuid = Guid.NewGuid().ToString("N");
                string strFolder = "{\"id\":\"" + uuid + "\",\"name\":\"" + fl.Name + "\",\"fid\":\"" + parentId + "\",\"type\":\"0\",\"projectid\":\"" + projectid + "\"}";
                JObject jsonObj1 = (JObject)JsonConvert.DeserializeObject(strFolder);
                jsonArr.Add(jsonObj1);
                // A subfolder is added to jsonArr before its contents, but to AppData.jsonFolder
                // only after its whole subtree. In jsonFolder the root comes first, and deeper
                // folders come before their parents.
                jsonArr = getFolderTree(jsonArr, fl, jsonObj1);
                AppData.jsonFolder.Add(jsonObj1);
                //平级文件夹，上级文件夹的Id需要变化
            }
            foreach (FileInfo f in folder.GetFiles("*.dwg"))
            {
                string uuid = Guid.NewGuid().ToString("N");
                // type "1" marks a file. size holds the byte length as text, and inputFilePath
                // holds the full path as UTF-8 Base64, so the path needs no JSON escaping.
                string strFile = "{\"id\":\"" + uuid + "\",\"name\":\"" + f.Name + "\",\"fid\":\"" + parentId + "\",\"type\":\"1\",\"projectid\":\"" + projectid + "\",\"size\":\"" + f.Length + "\",\"inputFilePath\":\"" + ToBase64String(f.FullName) + "\"}";//Base64编码
                JObject jsonObj2 = (JObject)JsonConvert.DeserializeObject(strFile);
                jsonArr.Add(jsonObj2);
                AppData.jsonFiles.Add(jsonObj2);
                // FileList gets the same files with their sizes, keyed by full path.
                AppData.FileList.Add(f.FullName, f.Length);
            }
            #endregion
            return jsonArr;
        }
        /// <summary>
        /// 创建树状菜单文件夹
        /// </summary>
        /// <param name="path"></param>
        public void createFolder(string path, string rootStr)
        {
            // Sends only the folder list, not the files: its JSON text is Base64-encoded and
            // posted together with the encoded root. A "200" code stores the returned data as text
            // in AppData.dataInfo. Any other code, or a null result, leaves it unchanged.
            JArray treeNodeList = AppData.jsonFolder;
            string content = treeNodeList.ToString();//获取树节点json数组
            content = ToBase64String(content);
            ResultEntity resultEntity = BdipApi.CreateTreeMenuGroup(content, rootStr);
            if (resultEntity != null)
            {
                if (resultEntity.code == "200")
                {
                    AppData.dataInfo = resultEntity.data.ToString();
                }
            }
        }
        /// <summary>
        /// 把字符串编码为base64字符串
        /// </summary>
        /// <param name="value">要编码的字符串</param>
        /// <returns>base64编码字符串</returns>
        public static string ToBase64String(string value)
        {
            // Null and "" both give "", so callers never get null back.
            if (value == null || value == "")
            {
                return "";
            }

            // Encodes the UTF-8 bytes. For example, "ab" is the bytes 0x61 0x62, which gives
            // "YWI=".
            byte[] _b_v = Encoding.UTF8.GetBytes(value);
            return Convert.ToBase64String(_b_v);
        }

        /// <summary>
        /// Each mode radio button, when checked or unchecked, only updates whether the leaflet
        /// option can be used.
        /// </summary>
        private void rbMode2D_Checked(object sender, RoutedEventArgs e)
        {
            refreshCbGenerateLeaflet();
        }

        private void rbMode2D_Unchecked(object sender, RoutedEventArgs e)
        {
            refreshCbGenerateLeaflet();
        }

        private void rbMode3D_Checked(object sender, RoutedEventArgs e)
        {
            refreshCbGenerateLeaflet();
        }

        private void rbMode3D_Unchecked(object sender, RoutedEventArgs e)
        {
            refreshCbGenerateLeaflet();
        }
        private void rbModeAll_Checked(object sender, RoutedEventArgs e)
        {
            refreshCbGenerateLeaflet();
        }

        private void rbModeAll_Unchecked(object sender, RoutedEventArgs e)
        {
            refreshCbGenerateLeaflet();
        }

        /// <summary>
        /// The leaflet check box is enabled in 2D and All modes. In 3D mode it is disabled, and
        /// GeneralCommandArguments also forces the leaflet off.
        /// </summary>
        public void refreshCbGenerateLeaflet()
        {
            cbGenerateLeaflet.IsEnabled = rbMode2D.IsChecked.GetValueOrDefault() || rbModeAll.IsChecked.GetValueOrDefault();
        }

        /// <summary>
        /// Opens the authorized-time panel on request. Its cancel command hides it through
        /// AuthorizedTimeFormItem_OnClickMouse.
        /// </summary>
        private void btnAccountNumber_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            authorizedTimeGrid.Visibility = Visibility.Visible;
            AuhthorizedTimeFormItem.LoadAuthorizedTimeInfo(true);
        }
        private void AuthorizedTimeFormItem_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            switch (eventCode)
            {
                case "command_cancel":
                    authorizedTimeGrid.Visibility = Visibility.Collapsed;
                    break;
            }
        }

        /// <summary>
        /// While a conversion is in progress it asks for confirmation; on Yes it hides the progress
        /// box and sets AppData.isStopCreateUploadTask. Otherwise it shows a message, closes the
        /// mask and clears that flag.
        /// </summary>
        private void dwgcloseImage_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (IsShowMaskAlways)
            {
                MessageBoxResult dr = MessageBox.Show(this.BelongWindow, "确认终止轻量化模型吗？", "信息确认", MessageBoxButton.YesNo, MessageBoxImage.Question);
                if (dr == MessageBoxResult.Yes)
                {
                    maskBox.Visibility = Visibility.Collapsed;
                    AppData.isStopCreateUploadTask = true;
                }
            }
            else
            {
                MessageBox.Show("转换成功，后台上传");
                maskGrid.Visibility = Visibility.Collapsed;
                AppData.isStopCreateUploadTask = false;
            }
        }

        /// <summary>
        /// Closes both the failure list and the mask.
        /// </summary>
        private void failClose_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            failImageGrid.Visibility = Visibility.Collapsed;
            maskGrid.Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// The clicked image's Tag holds a file path, and Explorer opens with that file selected.
        /// </summary>
        private void failFolderImage_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            Image img = (Image)sender;
            string strPath = img.Tag + "";
            System.Diagnostics.Process.Start("explorer.exe", "/select,\"" +
                                                         $"{strPath}\"");
        }

        /// <summary>
        /// Retry: restores the progress visuals, rebuilds the run arguments from the current UI and
        /// starts the worker again. RunWorkerAsync throws if the worker is still busy, so this must
        /// only run after the previous DoWork has finished.
        /// </summary>
        private void OK_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            AppData.isStopCreateUploadTask = false;
            //重置，开始转换模型
            failImageGrid.Visibility = Visibility.Collapsed;
            maskBox.Visibility = Visibility.Visible;
            dwgCloseImage.Visibility = Visibility.Visible;
            maskGridProgress.Visibility = Visibility.Visible;
            blackPanel.Visibility = Visibility.Visible;
            GeneralCommandArguments();
            backgroundWorkerDwgModel.RunWorkerAsync();
        }

        /// <summary>
        /// Clears the stop flag and hides the failure list and the progress parts without starting
        /// anything.
        /// </summary>
        private void Cancel_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            AppData.isStopCreateUploadTask = false;
            failImageGrid.Visibility = Visibility.Collapsed;
            maskBox.Visibility = Visibility.Collapsed;
            dwgCloseImage.Visibility = Visibility.Collapsed;
            maskGridProgress.Visibility = Visibility.Collapsed;
            blackPanel.Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// Hides the font-download dialog.
        /// </summary>
        private void btnCancel_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            downloadFonts.Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// UserState is the file name passed as the token to DownloadFileAsync, so it is not null
        /// for this download. The zip is unpacked into the fonts path up to the first "Fonts" in
        /// it; for "X\CLI\Fonts" that is "X\CLI\". The zip is deleted only when unpacking
        /// succeeded, and then the fonts folder is opened. The fonts path must contain "Fonts",
        /// because IndexOf returns -1 otherwise and Substring throws.
        /// </summary>
        private void client_DownloadFileCompleted(object sender, AsyncCompletedEventArgs e)
        {
            if (e.UserState != null)
            {
                maskGridProgress.Content = "字体文件下载完成";
                maskProcess.Background = ResourceDefine.状态_绿色;
                IsShowMaskAlways = false;
            }

            string downloadFileName = "FontsBig.zip";
            //下载完成后，解压缩
            string path = InstallService.Instance.RegistryReadInstallPath();
            string currentPath = DriverUtil.PragramData_RenreVia_BimEngineDwg_CLI_Fonts;
            int index = currentPath.IndexOf("Fonts");
            string testFileTempPath = currentPath.Substring(0, index);
            var zipPath = Path.Combine(path, downloadFileName);
            bool isUnZipFile = ZipUtil.UnZip(zipPath, testFileTempPath, null);
            if (isUnZipFile)
            {
                //删除文件
                FileAttributes fileAttributes = File.GetAttributes(zipPath);
                File.Delete(zipPath);
            }
            string strPath;
            strPath = DriverUtil.PragramData_RenreVia_BimEngineDwg_CLI_Fonts;
            System.Diagnostics.Process.Start("explorer.exe", $"{strPath}");  //打开文件夹
        }

        /// <summary>
        /// WebClient raises this on the thread that started the download, here the UI thread, so
        /// controls are set directly. The bar grows by the same share-of-width formula as the
        /// conversion progress.
        /// </summary>
        private void client_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            IsShowMaskAlways = true;
            maskProcess.Background = ResourceDefine.状态_绿色;
            maskGridProgress.Content = "正在下载 " + e.ProgressPercentage + "% 字体文件至字体库管理中";
            maskProcess.Width = maskBox.ActualWidth * e.ProgressPercentage / 100;
        }

        /// <summary>
        /// Downloads the font archive into the install path as FontsBig.zip. The credentials are
        /// read from the app settings. The completed and progress handlers are attached before the
        /// download starts, and all font-dialog controls are hidden while progress shows on the
        /// mask.
        /// </summary>
        private void btnOK_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            #region 下载字体库界面下载

            WebClient client = new WebClient();
            NetworkCredential nc = new NetworkCredential(WebConfigHelper.GetAppSettingsValue("FontsServerUser"), WebConfigHelper.GetAppSettingsValue("FontsServerPassword"), "http://203.0.113.10");//ftp服务器文件夹用户名和文件夹密码（设置项）
            client.Credentials = nc;
            string FTP_FileName = "http://static.download.example/fonts/Fonts.zip";
            string downloadFileName = "FontsBig.zip";
            string path = InstallService.Instance.RegistryReadInstallPath();
            // The install path is created if missing, so the file can be written there.
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }
            string downloadFilePath = Path.Combine(path, downloadFileName);
            client.Dispose();
            //显示下载弹窗信息（进度条）
            maskGrid.Visibility = Visibility.Visible;
            client.DownloadFileCompleted += client_DownloadFileCompleted;
            client.DownloadProgressChanged += client_DownloadProgressChanged;
            client.DownloadFileAsync(new Uri(FTP_FileName), downloadFilePath, downloadFileName);

            isdownload.Visibility = Visibility.Collapsed;
            btnOK.Visibility = Visibility.Collapsed;
            btnCancel.Visibility = Visibility.Collapsed;
            maskFontsImage.Visibility = Visibility.Collapsed;
            borderOK.Visibility = Visibility.Collapsed;
            borderCancel.Visibility = Visibility.Collapsed;
            btndownOK.Visibility = Visibility.Collapsed;
            borderDownOk.Visibility = Visibility.Collapsed;
            labeldownloadOk.Visibility = Visibility.Collapsed;
            downloadFonts.Visibility = Visibility.Collapsed;
            #endregion
        }

        /// <summary>
        /// Shows the font-download dialog with its OK and Cancel buttons and hides the "download
        /// done" parts. Its margins change with the mode, like the reminder panel.
        /// </summary>
        private void TextBlock_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            downloadFonts.Visibility = Visibility.Visible;
            isdownload.Visibility = Visibility.Visible;
            btnOK.Visibility = Visibility.Visible;
            btnCancel.Visibility = Visibility.Visible;
            maskfontsImage.Source = ResourceDefine.红色感叹号;
            borderOK.Visibility = Visibility.Visible;
            borderCancel.Visibility = Visibility.Visible;
            labeldownloadOk.Visibility = Visibility.Collapsed;
            btndownOK.Visibility = Visibility.Collapsed;
            borderDownOk.Visibility = Visibility.Collapsed;
            if (AppData.IsApiKind2Cloud)
            {
                downloadFonts.Margin = new Thickness(320, 100, 200, 80);
                borderOK.Margin = new Thickness(4, 30, -46, 20);
                borderCancel.Margin = new Thickness(48, 30, 4, 20);

            }
            else
            {
                downloadFonts.Margin = new Thickness(120, 100, 200, 80);
                borderOK.Margin = new Thickness(4, 30, -46, 4);
                borderCancel.Margin = new Thickness(48, 30, 4, 4);
            }
        }

        /// <summary>
        /// The close buttons go red on hover and back to white when the mouse leaves.
        /// </summary>
        private void FontsClose_MouseLeave(object sender, MouseEventArgs e)
        {
            fontsClose.Foreground = new SolidColorBrush((Color)ColorConverter.ConvertFromString("white"));

        }

        private void FontsClose_MouseEnter(object sender, MouseEventArgs e)
        {
            fontsClose.Foreground = new SolidColorBrush((Color)ColorConverter.ConvertFromString("red"));
        }

        /// <summary>
        /// The Cancel and Know buttons switch between grey and blue on hover.
        /// </summary>
        private void BtnCancel_MouseLeave(object sender, MouseEventArgs e)
        {
            btnCancel.Foreground = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#999999"));
        }

        private void BtnCancel_MouseEnter(object sender, MouseEventArgs e)
        {
            btnCancel.Foreground = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#4f90b6"));
        }

        /// <summary>
        /// Closes the reminder and goes on with the upload without checking the date again.
        /// </summary>
        private void btnKnow_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            remindSevenDays.Visibility = Visibility.Collapsed;
            btnUploadRun();
        }

        /// <summary>
        /// Opens the fonts folder the same way btnFontFactory does, but without creating the folder
        /// or catching errors.
        /// </summary>
        private void btnAdd_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            string currentPath = DriverUtil.PragramData_RenreVia_BimEngineDwg_CLI_Fonts;
            string downLoadFilesPath = currentPath + "\\打开下载更多字体文件....txt";
            System.Diagnostics.Process.Start("explorer.exe", "/select,\"" +
                                                   $"{downLoadFilesPath}\\\"");
        }

        private void RemintClose_MouseLeave(object sender, MouseEventArgs e)
        {
            remintClose.Foreground = new SolidColorBrush((Color)ColorConverter.ConvertFromString("white"));
        }

        private void RemintClose_MouseEnter(object sender, MouseEventArgs e)
        {
            remintClose.Foreground = new SolidColorBrush((Color)ColorConverter.ConvertFromString("red"));
        }

        private void BtnKnow_MouseLeave(object sender, MouseEventArgs e)
        {
            btnKnow.Foreground = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#999999"));
        }

        private void BtnKnow_MouseEnter(object sender, MouseEventArgs e)
        {
            btnKnow.Foreground = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#4f90b6"));
        }

        /// <summary>
        /// Toggles the "don't remind" choice and saves it with today's date. The value read from
        /// the file is flipped ("false" becomes "true" and the other way round). An empty file
        /// starts at "true". The write stores a single object, so the 7-day window in
        /// btnRun_MouseLeftButtonDown starts again on every toggle.
        /// </summary>
        private void radioImg_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            //当前时间大于保存文件的时间则弹出
            JArray jsonRemindSevenDay = new JArray();
            JArray jsonRemindSevenDayCheck = new JArray();
            string dateTimeStr = AppData.GetNetDateTime();
            // Uses the same network-date fallback and yyyy-MM-dd format as btnRun, so the saved
            // date compares cleanly later.
            string dateTimeStrNowCheck = (string.IsNullOrEmpty(dateTimeStr) ? DateTime.Now : Convert.ToDateTime(dateTimeStr)).ToString("yyyy-MM-dd");
            //获取当前时间与C:\isRemindSevenDay\isRemindSevenDay.cache文件  保存时间，判断是否要弹窗
            string pathsIsRemindSevenDay = @"C:\isRemindSevenDay";//保存目录
            if (!Directory.Exists(pathsIsRemindSevenDay))
            {
                //CreateFolder：按指定路径创建目录，不管路径下的子目录是否存在，都会创建。若指定目录存在，也不会抛出异常。
                Directory.CreateDirectory(pathsIsRemindSevenDay);
            }
            //isRemindSevenDay.cache    不存在就创建
            string IsRemindSevenDayPath = pathsIsRemindSevenDay + "\\isRemindSevenDay.cache";
            if (!File.Exists(IsRemindSevenDayPath))
            {
                File.Create(IsRemindSevenDayPath).Dispose();
            }
            //读取isRemindSevenDay.cache   JsonHelper
            string resultRemintJson2 = FileAccessHelper.ReaderTxtFile(IsRemindSevenDayPath);
            string resultRemintJson3 = "[" + resultRemintJson2 + "]";
            jsonRemindSevenDay = (JArray)JsonConvert.DeserializeObject(resultRemintJson3);
            if (jsonRemindSevenDay.Count > 0)
            {
                // When the file holds several objects, each one flips the field, and only the last
                // object's result is kept.
                for (int i = 0; i < jsonRemindSevenDay.Count; i++)
                {
                    isCheck = jsonRemindSevenDay[i]["isCheck"].ToString();
                    string dateTimeRemintNew = jsonRemindSevenDay[i]["dateTime"].ToString();
                    if (isCheck == "false")
                    {
                        radioImg.Source = ResourceDefine.选中单选框;
                        isCheck = "true";
                    }
                    else
                    {
                        radioImg.Source = ResourceDefine.取消单选框;
                        isCheck = "false";
                    }
                }
            }
            else
            {
                radioImg.Source = ResourceDefine.选中单选框;
                isCheck = "true";
            }
            // The object is written as joined text in the exact shape btnRun_MouseLeftButtonDown
            // reads back through its "isCheck" and "dateTime" keys.
            string isCheckStr = "{\"isCheck\":\"" + isCheck + "\",\"dateTime\":\"" + dateTimeStrNowCheck + "\"}";
            FileAccessHelper.WriteTxtFile(isCheckStr, IsRemindSevenDayPath);
        }
    }
}
