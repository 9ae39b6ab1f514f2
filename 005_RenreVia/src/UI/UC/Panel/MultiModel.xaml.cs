/*
 * Drives a WPF panel where the user picks models from a tree, gathers them in a selection list,
 * and then merges them or compares two of them through MultiModelService. AppData.IsApiKind2Cloud
 * picks the tree's source: either a per-user model tree from CloudBdipApi, or a project list where
 * selecting a project loads a menu tree from BdipApi. Tree building fills two shared dictionaries
 * keyed by node id, and later builds reuse the node objects found there instead of recreating
 * them. Selecting a tree node sets the target folder and gates the add button; changing the list
 * rebuilds the grid, regenerates the merged name and re-evaluates the merge and compare buttons.
 * Merge and compare run on BackgroundWorkers after license and upload-permission checks, and
 * progress events from the service drive a mask overlay.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using ZenlaVia.Core.Model.ModelTree;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model.Upload;
using System.ComponentModel;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Effects;
using System.Windows.Documents;
using Obmevan.Libs.License;
using Obmevan.Libs.License.Types;
using ZenlaVia.Core.Libs.Bim;
using ZenlaVia.Core.Service;
using MuiltModelActionTypeDefine = ZenlaVia.Core.Commons.ConstantDefine.MuiltModelActionTypeDefine;
using LicenseRequestTypeDefine = ZenlaVia.Core.Commons.ConstantDefine.LicenseRequestTypeDefine;

namespace RenreVia.UI.UC.Panel {
	/// <summary>
	/// MultiModel.xaml 的交互逻辑
	/// </summary>
	public partial class MultiModel : BaseUserControl {
		#region variable property

		/// <summary>
		/// Maps a node id such as "treeid:12" or "treeid:12-lvmid:5" to the raw entity behind it
		/// (TreeMenuEntity, ModelTreeEntity or LvmNodeEntity), which is why values are typed as
		/// object.
		/// </summary>
		private Dictionary<string, object> treeNodeData;
		/// <summary>
		/// The getter creates an empty dictionary on demand, so assigning null (as ClearCache and
		/// BindData do) is how it is reset; the next read starts from an empty map.
		/// </summary>
		public Dictionary<string, object> TreeNodeData {
			get {
				if (treeNodeData == null)
					treeNodeData = new Dictionary<string, object>();
				return treeNodeData;
			}
			set {
				treeNodeData = value;
			}
		}

		/// <summary>
		/// Maps the same node ids to the PropertyNodeItem objects shown in the tree; BuildTreeNode
		/// and BuildTreeEndNode look here first and update a found item instead of making a new
		/// one.
		/// </summary>
		private Dictionary<string, PropertyNodeItem> treeMenuNodes;
		public Dictionary<string, PropertyNodeItem> TreeMenuNodes {
			get {
				if (treeMenuNodes == null)
					treeMenuNodes = new Dictionary<string, PropertyNodeItem>();
				return treeMenuNodes;
			}
			set {
				treeMenuNodes = value;
			}
		}

		private ProjectInfoEntity SelectedProjectInfo {
			get;
			set;
		}
		public TreeMenuEntity SelectedTreeMenu {
			get;
			set;
		}
		public LvmNodeEntity SelectedLvmNode {
			get;
			set;
		}
		public PropertyNodeItem SelectedModelFolder {
			get;
			set;
		}

		/// <summary>
		/// Holds the models gathered for merge or compare, plus the chosen diff base and increment
		/// models; as with the dictionaries, assigning null resets it and the getter recreates an
		/// empty list.
		/// </summary>
		private PropertyNodeItemList selectedPropertyNodeItemList;
		public PropertyNodeItemList SelectedPropertyNodeItemList {
			get {
				if (selectedPropertyNodeItemList == null) {
					selectedPropertyNodeItemList = new PropertyNodeItemList();
				}
				return selectedPropertyNodeItemList;
			}
			set {
				selectedPropertyNodeItemList = value;
			}
		}

		/// <summary>
		/// Runs MergeModels off the UI thread; its DoWork and completion handlers are wired in the
		/// constructor.
		/// </summary>
		private BackgroundWorker backgroundWorkerMergeModel;

		private BackgroundWorker backgroundWorkerCompareModel;

		/// <summary>
		/// While true, clicking the mask overlay does not hide it; ShowMergeModelProgress sets it
		/// true for start and doing events and false for success and fail events.
		/// </summary>
		private bool IsShowMaskAlways { get; set; }

		/// <summary>
		/// Records whether the last requested action was a merge or a compare; the merge and
		/// compare button handlers set it on both of their paths.
		/// </summary>
		private MuiltModelActionTypeDefine MuiltModelActionType { get; set; }
		#endregion

		#region construct

		/// <summary>
		/// Subscribes to the shared MultiModelService and LanguageService instances, so those
		/// events keep a reference to this control; the initial labels are applied on Loaded rather
		/// than here.
		/// </summary>
		public MultiModel() {
			//注册UI初始化方法
			this.InitializeComponent();
			backgroundWorkerMergeModel = new BackgroundWorker();
			MultiModelService.Instance.OnClickMouse += Instance_OnClickMouse;
			backgroundWorkerMergeModel.DoWork += new DoWorkEventHandler(backgroundWorkerMergeModel_DoWork);
			backgroundWorkerMergeModel.RunWorkerCompleted += new RunWorkerCompletedEventHandler(backgroundWorkerMergeModel_RunWorkerCompleted);
			backgroundWorkerCompareModel = new BackgroundWorker();
			backgroundWorkerCompareModel.DoWork += new DoWorkEventHandler(backgroundWorkerCompareModel_DoWork);
			backgroundWorkerCompareModel.RunWorkerCompleted += new RunWorkerCompletedEventHandler(backgroundWorkerCompareModel_RunWorkerCompleted);
			LanguageService.Instance.OnClickMouse += LanguageInstance_OnClickMouse;
			this.Loaded += Model_Loaded;

		}


		/// <summary>
		/// Only "command_change_lang" is handled; data is compared against culture codes, and a
		/// code matching none of the branches leaves every label as it was.
		/// </summary>
		private void LanguageInstance_OnClickMouse(string eventCode, object data, object sender, EventArgs e) {
			//多语言
			if ("command_change_lang" == eventCode) {
				if (data.Equals("zh-CN")) {
					columnHeader2.Header = "模型名";
					columnHeader3.Header = "模型所在目录";
					columnHeader4.Header = "模型对比";
					columnHeader5.Header = "模型对比设置";
					columnHeader6.Header = "操作";
					btnAddModel.LabelText = "加入已选模型列表";
					btnSetTargetModelTreeMenu.LabelText = "设为目标目录";
					btnMergeModels.LabelText = "模型合并";
					btnCompareModels.LabelText = "模型对比";
					btnLicenseInfo.LabelText = "轻量化授权管理";
					btnAddModel.ToolTip = "加入[选择模型列表]";
					btnSetTargetModelTreeMenu.ToolTip = "设为[目标目录]";
					btnHelpVideoMergeModel.LabelText = "合模帮助";
					btnHelpVideoDiffModel.LabelText = "对比帮助";
					btnHelpVideoMergeModel.ToolTip = "合模帮助";
					btnHelpVideoDiffModel.ToolTip = "对比帮助";
				}
				if (data.Equals("en-US")) {
					btnMergeModels.LabelText = "Model combine";
					columnHeader2.Header = "Model name";
					columnHeader3.Header = "Model directory";
					columnHeader4.Header = "Comparison";
					columnHeader5.Header = "Setting";
					columnHeader6.Header = "Operation";
					btnCompareModels.LabelText = "Model compare";
					btnLicenseInfo.LabelText = "Authorization";
					btnAddModel.ToolTip = "Add [Select model list]";
					btnSetTargetModelTreeMenu.ToolTip = "Set as [target directory]";
					btnHelpVideoMergeModel.LabelText = "combine";
					btnHelpVideoDiffModel.LabelText = "compare";
					btnHelpVideoMergeModel.ToolTip = "Help - model combine";
					btnHelpVideoDiffModel.ToolTip = "Help - model compare";
				}
				if (data.Equals("ru-RU")) {
					columnHeader2.Header = "下載";
					columnHeader3.Header = "";
					btnAddModel.LabelText = "加入已选模型列表";
					btnSetTargetModelTreeMenu.LabelText = "设为目标目录";
					btnMergeModels.LabelText = "模型合并";
					btnCompareModels.LabelText = "模型对比";
					btnLicenseInfo.LabelText = "授权管理";
				}
			}

		}

		#endregion

		#region ui-event

		/// <summary>
		/// Sets the license form to the MultiModel request type before any license check can open
		/// it, then applies labels for App.Language in the same way as the language-change handler.
		/// </summary>
		private void Model_Loaded(object sender, RoutedEventArgs e) {
			this.licenseFormItem.LicenseRequestType = LicenseRequestTypeDefine.MultiModel;
			//多语言
			if (App.Language.Equals("zh-CN")) {
				columnHeader2.Header = "模型名";
				columnHeader3.Header = "模型所在目录";
				columnHeader4.Header = "模型对比";
				columnHeader5.Header = "模型对比设置";
				columnHeader6.Header = "操作";
				btnAddModel.LabelText = "加入已选模型列表";
				btnSetTargetModelTreeMenu.LabelText = "设为目标目录";
				btnMergeModels.LabelText = "模型合并";
				btnCompareModels.LabelText = "模型对比";
				btnLicenseInfo.LabelText = "轻量化授权管理";
				btnAddModel.ToolTip = "加入[选择模型列表]";
				btnSetTargetModelTreeMenu.ToolTip = "设为[目标目录]";
				btnHelpVideoMergeModel.LabelText = "合模帮助";
				btnHelpVideoDiffModel.LabelText = "对比帮助";
				btnHelpVideoMergeModel.ToolTip = "合模帮助";
				btnHelpVideoDiffModel.ToolTip = "对比帮助";
			}
			if (App.Language.Equals("en-US")) {
				columnHeader2.Header = "Model name";
				columnHeader3.Header = "The directory of this model";
				columnHeader4.Header = "Comparison";
				columnHeader5.Header = "Settings";
				columnHeader6.Header = "Operation";
				btnMergeModels.LabelText = "Model merging";
				btnLicenseInfo.LabelText = "Authorization";
				btnCompareModels.LabelText = "Model compare";
				btnAddModel.ToolTip = "Join the [selection model list]";
				btnSetTargetModelTreeMenu.ToolTip = "Set up as [target directory]";
				btnHelpVideoMergeModel.LabelText = "combine";
				btnHelpVideoDiffModel.LabelText = "compare";
				btnHelpVideoMergeModel.ToolTip = "Help - model combine";
				btnHelpVideoDiffModel.ToolTip = "Help - model compare";
			}
			if (App.Language.Equals("ru-RU")) {
				columnHeader2.Header = "下載";
				columnHeader3.Header = "";
				btnAddModel.LabelText = "加入已选模型列表";
				btnSetTargetModelTreeMenu.LabelText = "设为目标目录";
				btnMergeModels.LabelText = "模型合并";
				btnCompareModels.LabelText = "模型对比";
			}
			// The authorized-time button is shown only when BdipCode renders as one of these two
			// strings; otherwise it is Hidden, which still keeps its layout space, unlike
			// Collapsed.
			if ("CloudBdipA".Equals(AppData.BdipCode.ToString()) || "MyCloudBdip".Equals(AppData.BdipCode.ToString())) {
				this.btnAuthorizedTime.Visibility = Visibility.Visible;
			} else {
				this.btnAuthorizedTime.Visibility = Visibility.Hidden;
			}
		}

		/// <summary>
		/// Progress may be reported from the worker thread, so the update is marshalled with
		/// Dispatcher.Invoke, which blocks the caller until the UI has applied it. data must be a
		/// boxed int percentage or the cast throws, and the mask is always shown on this path.
		/// </summary>
		private void Instance_OnClickMouse(string eventCode, object data, object sender, EventArgs e) {
			Application.Current.Dispatcher.Invoke(new Action(delegate {
				var progress = (int)data;
				ShowMergeModelProgress(eventCode, true, progress);
			}));
		}

		/// <summary>
		/// With clean set, every list, selection and cache is dropped first and the UI that depends
		/// on them is recomputed from that empty state; in both cases the column layout is reset
		/// and the tree source chosen by AppData.IsApiKind2Cloud is reloaded.
		/// </summary>
		public void BindData(bool clean = false) {
			if (clean) {
				//Clear List
				listBoxProjectInfo.ItemsSource = null;
				modelTreeView.ItemsSource = null;
				dataGrid.ItemsSource = null;
				multiModelName.Text = string.Empty;
				licenseGrid.Visibility = Visibility.Collapsed;
				TreeNodeData = null;
				TreeMenuNodes = null;
				SelectedProjectInfo = null;
				SelectedTreeMenu = null;
				SelectedLvmNode = null;
				SelectedModelFolder = null;
				SelectedPropertyNodeItemList = null;
				//UI
				FeachSelectedModelFolder();
				RefeshSelectedDataList();
				RefreshMergeButton();
			}
			ResetUIControls();
			if (AppData.IsApiKind2Cloud) {
				LoadUserModelTree();
			} else {
				LoadProjectInfo();
			}
		}

		/// <summary>
		/// Cloud mode has no project list, so its column shrinks to zero width; otherwise it gets a
		/// fixed 200-pixel column.
		/// </summary>
		public void ResetUIControls() {
			if (AppData.IsApiKind2Cloud) {
				projectListColumn.Width = new GridLength(0);
			} else {
				projectListColumn.Width = new GridLength(200);
			}
		}

		#endregion


		#region project info

		/// <summary>
		/// A failed request leaves projectInfoList null, which empties the list box rather than
		/// keeping the previous projects.
		/// </summary>
		public void LoadProjectInfo() {
			long userid = AppData.MyInfo.id;
			ResultEntity result = null;

			result = BdipApi.GetUserProjects(userid);

			List<ProjectInfoEntity> projectInfoList = null;
			if (result.ReadIsOk()) {
				projectInfoList = JsonHelper.Deserialize<List<ProjectInfoEntity>>(result.data);
			}
			//Binding UI
			listBoxProjectInfo.ItemsSource = projectInfoList;
			// The list box shows each project's name and exposes its id as SelectedValue;
			// listBoxProjectInfo_SelectionChanged reacts to the selection.
			listBoxProjectInfo.DisplayMemberPath = "name";
			listBoxProjectInfo.SelectedValuePath = "id";

		}

		/// <summary>
		/// Clears the caches first whatever clearCache says, then fetches the whole offline tree
		/// for the current user and binds it as the root list.
		/// </summary>
		private void LoadUserModelTree(bool clearCache = true) {
			ClearCache();
			long userid = AppData.MyInfo.id;
			ResultEntity result = null;

			result = CloudBdipApi.GetOfflineAllChildTreeNodeByUserId(userid);

			List<ModelTreeEntity> modelTreeList = null;
			if (result.ReadIsOk()) {
				modelTreeList = JsonHelper.Deserialize<List<ModelTreeEntity>>(result.data);
			}
			//Binding UI
			this.BindTreeMenu(null, modelTreeList);
		}

		/// <summary>
		/// Drops the node caches and the current tree selections, but keeps SelectedProjectInfo,
		/// SelectedModelFolder and the selection list.
		/// </summary>
		private void ClearCache() {
			TreeNodeData = null;
			TreeMenuNodes = null;
			SelectedTreeMenu = null;
			SelectedLvmNode = null;
		}

		/// <summary>
		/// Called when a project is selected and after a merge or compare succeeds; with clearCache
		/// false, cached node objects are reused and updated in place by BuildTreeNode.
		/// </summary>
		public void LoadTreeMenu(int projectid, bool clearCache = true) {
			if (clearCache)
				ClearCache();
			long userid = AppData.MyInfo.id;
			ResultEntity result = null;

			result = BdipApi.GetUserProjectModelTree(userid, projectid);

			List<TreeMenuEntity> treeMenuList = null;
			if (result.ReadIsOk()) {
				treeMenuList = JsonHelper.Deserialize<List<TreeMenuEntity>>(result.data);
			}
			//Binding UI
			this.BindTreeMenu(treeMenuList, null);
		}

		/// <summary>
		/// Each call passes exactly one of the two lists; each root entity becomes a top-level
		/// node, and BuildTreeNode builds its descendants recursively. Setting ItemsSource to null
		/// first forces the tree to rebind.
		/// </summary>
		private void BindTreeMenu(List<TreeMenuEntity> treeMenuList, List<ModelTreeEntity> modelTreeList) {
			List<PropertyNodeItem> nodeItemList = new List<PropertyNodeItem>();

			//1: treeMenu
			if (treeMenuList != null) {
				foreach (var treeMenu in treeMenuList) {
					var nodeItem = this.BuildTreeNode(treeMenu, null, null);
					nodeItemList.Add(nodeItem);
				}
			}
			//2: modelTree
			if (modelTreeList != null) {
				foreach (var modelTreeEntity in modelTreeList) {
					var nodeItem = this.BuildTreeNode(null, modelTreeEntity, null);
					nodeItemList.Add(nodeItem);
				}
			}


			//Binding treeList
			modelTreeView.ItemsSource = null;
			modelTreeView.ItemsSource = nodeItemList;
		}

		/// <summary>
		/// Builds one node from whichever entity is non-null and recurses into its children,
		/// attaching each child to parentNode. For a menu with id 12 named Roof, the id is
		/// "treeid:12" and the text is "[Roof]"; a model-tree folder also gets brackets, while a
		/// model node shows its bare name. If both entities were passed, the model-tree branch runs
		/// second and its node is returned.
		/// </summary>
		private PropertyNodeItem BuildTreeNode(TreeMenuEntity treeMenu, ModelTreeEntity modelTreeEntity, PropertyNodeItem parentNode) {
			string nodeId = null;
			string nodeDisplayName = null;
			PropertyNodeItem nodeItem = null;

			//----------------------------------
			//for level 1 以后的父节点（依据treeMenu）
			//----------------------------------
			if (treeMenu != null) {
				nodeId = "treeid:" + treeMenu.id + "";
				nodeDisplayName = "[" + treeMenu.name + "]";
				//Cached
				if (TreeNodeData.ContainsKey(nodeId)) {
					TreeNodeData[nodeId] = treeMenu;
				} else {
					TreeNodeData.Add(nodeId, treeMenu);
				}
				//Cached
				if (TreeMenuNodes.ContainsKey(nodeId)) {
					nodeItem = TreeMenuNodes[nodeId];
					nodeItem.Name = nodeId;
					nodeItem.DisplayName = nodeDisplayName;
				} else {
					nodeItem = new PropertyNodeItem();
					nodeItem.Name = nodeId;
					nodeItem.DisplayName = nodeDisplayName;
					nodeItem.ProjectInfo = this.SelectedProjectInfo;
					TreeMenuNodes.Add(nodeId, nodeItem);
				}
				nodeItem.TreeMenuEntityData = treeMenu;
				// Root calls pass no parent, so the node is returned to BindTreeMenu instead of
				// being added to a Children collection.
				if (parentNode != null) {
					nodeItem.Parent = parentNode;
					parentNode.Children.Add(nodeItem);
				}
				//Child Nodes
				if (treeMenu.subTreeMenu != null && treeMenu.subTreeMenu.Count > 0) {
					//TreeMenuEntity subTreeMenu
					foreach (TreeMenuEntity subTreeMenu in treeMenu.subTreeMenu) {
						this.BuildTreeNode(subTreeMenu, null, nodeItem);
					}

				}
				// Leaf LVM nodes are added after the sub-menus, so within a menu its sub-menus
				// come first among the children.
				if (treeMenu.subLvmNodes != null && treeMenu.subLvmNodes.Count > 0) {
					//LvmNodeEntityData subLvmNodes
					foreach (LvmNodeEntity subLvmNodes in treeMenu.subLvmNodes) {
						this.BuildTreeEndNode(subLvmNodes, null, nodeItem);
					}
				}
			}

			//----------------------------------
			//for level 1 以后的父节点（依据ModelTreeEntity）
			//----------------------------------
			if (modelTreeEntity != null) {
				nodeId = "treeid:" + modelTreeEntity.id + "";
				if (modelTreeEntity.ReadIsModeNode()) {
					nodeDisplayName = modelTreeEntity.nodeName;
				} else {
					nodeDisplayName = "[" + modelTreeEntity.nodeName + "]";
				}
				//Cached
				if (TreeNodeData.ContainsKey(nodeId)) {
					TreeNodeData[nodeId] = modelTreeEntity;
				} else {
					TreeNodeData.Add(nodeId, modelTreeEntity);
				}
				// The "（+）" suffix marks entities whose HasLocal3dsvfFullUrl is true; it is
				// applied before the cache lookup, so reused items also get the current suffix.
				if (modelTreeEntity.HasLocal3dsvfFullUrl()) {
					//Local
					nodeDisplayName = nodeDisplayName + "（+）";
				}
				//Cached
				if (TreeMenuNodes.ContainsKey(nodeId)) {
					nodeItem = TreeMenuNodes[nodeId];
					nodeItem.Name = nodeId;
					nodeItem.DisplayName = nodeDisplayName;
				} else {
					nodeItem = new PropertyNodeItem();
					nodeItem.Name = nodeId;
					nodeItem.DisplayName = nodeDisplayName;
					TreeMenuNodes.Add(nodeId, nodeItem);
				}
				nodeItem.ModelTreeEntityData = modelTreeEntity;
				if (parentNode != null) {
					nodeItem.Parent = parentNode;
					parentNode.Children.Add(nodeItem);
				}
				//Child Nodes
				if (modelTreeEntity.childTreeModel != null && modelTreeEntity.childTreeModel.Count > 0) {
					//TreeModelEntity subTreeMenu
					foreach (ModelTreeEntity subModelTreeEntity in modelTreeEntity.childTreeModel) {
						this.BuildTreeNode(null, subModelTreeEntity, nodeItem);
					}

				}
			}

			return nodeItem;
		}

		/// <summary>
		/// Builds a leaf for an LVM node. With treeid 12 and id 5 the id is "treeid:12-lvmid:5", so
		/// the same LVM id under two menus gives two distinct nodes.
		/// </summary>
		private PropertyNodeItem BuildTreeEndNode(LvmNodeEntity lvmNode, ModelTreeEntity modelTreeEntity, PropertyNodeItem parentNode) {
			string nodeId = null;
			string nodeDisplayName = null;

			//----------------------------------
			//for lvmnode（NodeEntityData）
			//----------------------------------

			nodeId = string.Format("treeid:{0}-lvmid:{1}", lvmNode.treeid, lvmNode.id);
			nodeDisplayName = lvmNode.name;
			//Cached
			if (TreeNodeData.ContainsKey(nodeId)) {
				TreeNodeData[nodeId] = lvmNode;
			} else {
				TreeNodeData.Add(nodeId, lvmNode);
			}
			if (lvmNode.HasLocal3dsvfFullUrl()) {
				//Local
				nodeDisplayName = nodeDisplayName + "（+）";
			}

			//Cached
			PropertyNodeItem nodeItem = new PropertyNodeItem();
			// When the id is already cached, the existing item gets only a new name and text, so
			// it keeps the ProjectInfo, LvmNodeEntityData and ModelTreeEntityData it was created
			// with.
			if (TreeMenuNodes.ContainsKey(nodeId)) {
				nodeItem = TreeMenuNodes[nodeId];
				nodeItem.Name = nodeId;
				nodeItem.DisplayName = nodeDisplayName;
			} else {
				nodeItem = new PropertyNodeItem();
				nodeItem.Name = nodeId;
				nodeItem.DisplayName = nodeDisplayName;
				nodeItem.ProjectInfo = this.SelectedProjectInfo;
				nodeItem.LvmNodeEntityData = lvmNode;
				nodeItem.ModelTreeEntityData = modelTreeEntity;
				TreeMenuNodes.Add(nodeId, nodeItem);
			}
			if (parentNode != null) {
				nodeItem.Parent = parentNode;
				parentNode.Children.Add(nodeItem);
			}

			return nodeItem;
		}


		/// <summary>
		/// Enables the add button only when the selection can be added: in cloud mode a model node,
		/// in project mode an LVM node with a local file. FeachSelectedModelFolder then derives the
		/// target folder from the current selection.
		/// </summary>
		private void modelTreeView_SelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e) {
			PropertyNodeItem selectedItemData = (PropertyNodeItem)this.modelTreeView.SelectedItem;
			//Multi Model
			if (selectedItemData != null) {
				this.btnAddModel.Selected = false;
				if (AppData.IsApiKind2Cloud) {
					if (selectedItemData != null && selectedItemData.ModelTreeEntityData != null) {
						if (selectedItemData.ModelTreeEntityData.ReadIsModeNode()) {
							selectedItemData = (PropertyNodeItem)selectedItemData.Parent;
							this.btnAddModel.Selected = true;
						}
					} else {
						this.btnAddModel.Selected = false;
					}
				} else {
					//get selecteditem local path
					LvmNodeEntity selectedLvmNodeEntity = selectedItemData.LvmNodeEntityData;
					if (selectedLvmNodeEntity != null && selectedLvmNodeEntity.HasLocal3dsvfFullUrl()) {
						selectedItemData = (PropertyNodeItem)selectedItemData.Parent;
						this.btnAddModel.Selected = true;
					} else {
						this.btnAddModel.Selected = false;
					}
				}
			}
			this.FeachSelectedModelFolder();
		}

		/// <summary>
		/// The as cast yields null when nothing is selected, and the tree is then left as it is.
		/// </summary>
		private void listBoxProjectInfo_SelectionChanged(object sender, SelectionChangedEventArgs e) {
			this.SelectedProjectInfo = this.listBoxProjectInfo.SelectedItem as ProjectInfoEntity;
			if (this.SelectedProjectInfo != null) {
				LoadTreeMenu(this.SelectedProjectInfo.id);
			}
		}

		/// <summary>
		/// The target folder is the selected node itself, or its parent when the selection is a
		/// model node (cloud mode) or any LVM node (project mode). With nothing selected, the
		/// previous SelectedModelFolder and its path label stay unchanged and only the set-target
		/// button turns off.
		/// </summary>
		public void FeachSelectedModelFolder() {
			PropertyNodeItem selectedItemData = (PropertyNodeItem)this.modelTreeView.SelectedItem;
			if (selectedItemData != null) {
				if (AppData.IsApiKind2Cloud) {
					if (selectedItemData != null && selectedItemData.ModelTreeEntityData != null) {
						//get selecteditem local path
						if (selectedItemData.ModelTreeEntityData.ReadIsModeNode()) {
							selectedItemData = (PropertyNodeItem)selectedItemData.Parent;
						}
					}
					this.SelectedModelFolder = selectedItemData;
				} else {
					//get selecteditem local path
					LvmNodeEntity selectedLvmNodeEntity = selectedItemData.LvmNodeEntityData;
					if (selectedLvmNodeEntity != null) {
						selectedItemData = (PropertyNodeItem)selectedItemData.Parent;
					}
					this.SelectedModelFolder = selectedItemData;
				}
				this.btnSetTargetModelTreeMenu.Selected = true;
			} else {
				this.btnSetTargetModelTreeMenu.Selected = false;
			}
			// The label shows the text returned by FeatchParentTreeDisplayName for the current
			// target folder.
			if (SelectedModelFolder != null)
				this.labelSelectedModelPath.Content = SelectedModelFolder.FeatchParentTreeDisplayName();

		}

		/// <summary>
		/// Runs on a worker thread, so the mask and the name text box are touched only inside
		/// Dispatcher.Invoke; the name is copied out synchronously before the service call uses it.
		/// </summary>
		private void backgroundWorkerMergeModel_DoWork(object sender, DoWorkEventArgs e) {
			string modelNewName = string.Empty;

			Application.Current.Dispatcher.Invoke(new Action(delegate {
				maskGrid.Visibility = Visibility.Visible;
				maskGridProgress.Content = "";
				modelNewName = multiModelName.Text;
			}));
			// Every "#" is stripped from the new name, so "A#1-B" is sent as "A1-B".
			if (modelNewName.Contains("#")) {
				modelNewName = modelNewName.Replace("#", "");
			}
			// Reads the selection list and target folder from the worker thread;
			// SelectedModelFolder is set here because the merge button is enabled only when a
			// folder exists. Any exception thrown here reaches RunWorkerCompleted as e.Error.
			ResultEntity result = MultiModelService.Instance.MergeModels(modelNewName, this.SelectedPropertyNodeItemList.SelectedModelList, this.SelectedProjectInfo, this.SelectedModelFolder.ModelTreeMenuId, "");
			//refresh model tree
			Application.Current.Dispatcher.Invoke(new Action(delegate {
				if (result.ReadIsOk()) {
					if (AppData.IsApiKind2Cloud) {
						LoadUserModelTree(false);
					} else {
						if (this.SelectedProjectInfo != null) {
							LoadTreeMenu(this.SelectedProjectInfo.id);
						}
					}
				}
			}));

		}
		/// <summary>
		/// Handles only faults: the mask is released and hidden and the exception message is shown.
		/// On a normal finish the progress events decide what the mask shows.
		/// </summary>
		private void backgroundWorkerMergeModel_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e) {
			if (e.Error != null) {
				this.IsShowMaskAlways = false;
				maskGrid.Visibility = Visibility.Collapsed;
				MessageBoxHelper.ShowMessageBox("", e.Error.Message, System.Windows.Forms.MessageBoxIcon.Hand);
			}
		}

		/// <summary>
		/// Follows the same flow as the merge worker, except that the name keeps any "#" and the
		/// service gets the diff base and increment models instead of the whole list.
		/// </summary>
		private void backgroundWorkerCompareModel_DoWork(object sender, DoWorkEventArgs e) {
			string modelNewName = string.Empty;
			Application.Current.Dispatcher.Invoke(new Action(delegate {
				maskGrid.Visibility = Visibility.Visible;
				maskGridProgress.Content = "";
				modelNewName = multiModelName.Text;
			}));
			ResultEntity result = MultiModelService.Instance.DiffModels(modelNewName, this.SelectedPropertyNodeItemList.DiffBaseModel, this.SelectedPropertyNodeItemList.DiffIncrementModel, this.SelectedProjectInfo, this.SelectedModelFolder.ModelTreeMenuId, "");
			//refresh model tree
			Application.Current.Dispatcher.Invoke(new Action(delegate {
				if (result.ReadIsOk()) {
					if (AppData.IsApiKind2Cloud) {
						LoadUserModelTree(false);
					} else {
						if (this.SelectedProjectInfo != null) {
							LoadTreeMenu(this.SelectedProjectInfo.id);
						}
					}
				}
			}));
		}
		/// <summary>
		/// Compare failures are reported in exactly the same way as merge failures.
		/// </summary>
		private void backgroundWorkerCompareModel_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e) {
			backgroundWorkerMergeModel_RunWorkerCompleted(sender, e);
		}


		/// <summary>
		/// The button's Selected flag, set on tree selection, is the gate. The conditions are
		/// checked again here, and in cloud mode a model also needs HasLocal3dsvfFullUrl, so a
		/// model without a local file is not added and no message is shown.
		/// </summary>
		private void btnAddModel_MouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e) {
			if (this.btnAddModel.Selected) {
				PropertyNodeItem selectedItemData = (PropertyNodeItem)this.modelTreeView.SelectedItem;
				if (AppData.IsApiKind2Cloud) {
					if (selectedItemData != null && selectedItemData.ModelTreeEntityData != null && selectedItemData.ModelTreeEntityData.ReadIsModeNode() && selectedItemData.ModelTreeEntityData.HasLocal3dsvfFullUrl()) {
						//add to list
						SelectedPropertyNodeItemList.Add(selectedItemData);
						this.RefeshSelectedDataList();
						this.RefreshMergeButton();
					}
				} else {
					//get selecteditem local path
					if (selectedItemData != null && selectedItemData.LvmNodeEntityData != null && selectedItemData.LvmNodeEntityData.HasLocal3dsvfFullUrl()) {
						//add to list
						SelectedPropertyNodeItemList.Add(selectedItemData);
						this.RefeshSelectedDataList();
						this.RefreshMergeButton();
					}
				}
			}
		}

		/// <summary>
		/// Column 0 must hold the row checkbox; each generated row's checkbox takes the header's
		/// state, including null when the header is indeterminate.
		/// </summary>
		private void CheckBox_Click_SelectAll(object sender, RoutedEventArgs e) {
			CheckBox checkBoxAll = (CheckBox)sender;
			for (int i = 0; i < dataGrid.Items.Count; i++) {
				DataGridRow row = (DataGridRow)(dataGrid.ItemContainerGenerator.ContainerFromIndex(i));
				CheckBox cellCheckBox = (CheckBox)dataGrid.Columns[0].GetCellContent(row);
				cellCheckBox.IsChecked = checkBoxAll.IsChecked;
			}
		}

		/// <summary>
		/// Recomputes the target folder from the current tree selection, then re-evaluates the two
		/// action buttons that depend on it.
		/// </summary>
		private void btnSetTargetModelTreeMenu_MouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e) {
			//get selecteditem
			FeachSelectedModelFolder();
			RefreshMergeButton();
		}
		/// <summary>
		/// Merge needs a target folder, a non-empty name and at least two listed models. Compare
		/// needs a target folder, a non-empty name and IsReadyForDiff, because the compare worker
		/// reads SelectedModelFolder.
		/// </summary>
		private void RefreshMergeButton() {
			//MergeButton
			if (SelectedModelFolder != null && !string.IsNullOrEmpty(this.multiModelName.Text) && SelectedPropertyNodeItemList.SelectedModelList.Count > 1) {
				// The Selected flag doubles as the enabled state: the merge click handler does
				// nothing unless it is true.
				this.btnMergeModels.Selected = true;
			} else {
				this.btnMergeModels.Selected = false;
			}
			if (SelectedModelFolder != null && !string.IsNullOrEmpty(this.multiModelName.Text) && SelectedPropertyNodeItemList.IsReadyForDiff) {
				this.btnCompareModels.Selected = true;
			} else {
				this.btnCompareModels.Selected = false;
			}

		}

		/// <summary>
		/// Rebinding through null forces the grid to refresh even though the same list instance is
		/// reassigned. The merged name joins each model's ModelDataName with "-", so A, B and C
		/// give "A-B-C"; each += raises TextChanged, so RefreshMergeButton runs repeatedly.
		/// </summary>
		public void RefeshSelectedDataList() {
			//Binding Data
			dataGrid.ItemsSource = null;
			dataGrid.ItemsSource = SelectedPropertyNodeItemList.SelectedModelList;
			//Merged Name
			if (SelectedPropertyNodeItemList.SelectedModelList.Count > 0) {
				this.multiModelName.Text = string.Empty;
				for (int i = 0; i < SelectedPropertyNodeItemList.SelectedModelList.Count; i++) {
					PropertyNodeItem itemData = SelectedPropertyNodeItemList.SelectedModelList[i];
					this.multiModelName.Text += itemData.ModelDataName;
					if (i != (SelectedPropertyNodeItemList.SelectedModelList.Count - 1)) {
						//连字符
						this.multiModelName.Text += "-";
					}

				}

			}

		}

		#endregion

		#region Datagrid

		/// <summary>
		/// Tag carries the row key and CommandParameter the action; appending "" turns null into an
		/// empty string, so the switch never sees null. An unknown action changes nothing but still
		/// refreshes the grid and buttons.
		/// </summary>
		private void DataGrid_Button_Click(object sender, RoutedEventArgs e) {
			System.Windows.Controls.Button button = (System.Windows.Controls.Button)sender;
			string itemkey = button.Tag + "";
			//remove
			switch (button.CommandParameter + "") {
			case "remove":
				SelectedPropertyNodeItemList.Remove(itemkey);
				break;
			case "diff1":
				// The found item becomes the diff base that the compare worker passes to
				// DiffModels.
				SelectedPropertyNodeItemList.DiffBaseModel = SelectedPropertyNodeItemList.FindOne(itemkey);
				break;
			case "diff2":
				SelectedPropertyNodeItemList.DiffIncrementModel = SelectedPropertyNodeItemList.FindOne(itemkey);
				break;
			}

			//refresh datagrid
			this.RefeshSelectedDataList();
			//refresh mergebutton
			this.RefreshMergeButton();

		}

		#endregion

		#region Merge Model

		/// <summary>
		/// selectAllById runs before the checks on every click. The checks short-circuit in order,
		/// so a license problem opens the license form before any upload-permission request is
		/// made.
		/// </summary>
		private void btnMergeModels_MouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e) {
			AppData.selectAllById();
			if (this.btnMergeModels.Selected && checkLicense() && checkUploadPermit()) {

				// isTransformationModel is compared as text. Only the exact string "false" opens
				// the authorized-time panel instead of merging, and no worker is started from here
				// in that case; any other value, null included, starts the merge at once.
				if ("false".Equals(AppData.isTransformationModel)) {
					//打开授权时间窗口
					this.authorizedTimeGrid.Visibility = Visibility.Visible;
					AuhthorizedTimeFormItem.LoadAuthorizedTimeInfo();
					this.MuiltModelActionType = MuiltModelActionTypeDefine.MergeModel;

				} else {
					//执行合并模型动作
					this.MuiltModelActionType = MuiltModelActionTypeDefine.MergeModel;
					// RunWorkerAsync throws InvalidOperationException if the previous merge is
					// still running.
					backgroundWorkerMergeModel.RunWorkerAsync();
				}
			}
		}

		/// <summary>
		/// Ignores events without the "multi_model_" prefix. Each known code picks a message for
		/// zh-CN or en-US, a bar color, and whether the mask may be dismissed; other languages
		/// leave msg null, which keeps the old text. An unknown "multi_model_" code still shows the
		/// mask and resizes the bar.
		/// </summary>
		private void ShowMergeModelProgress(string eventCode, bool showOrHide, int proces) {
			if (!eventCode.StartsWith("multi_model_")) return;
			string msg = null;
			switch (eventCode) {
			case "multi_model_merge_start":
                    if (App.Language.Equals("zh-CN")) {
						msg = "模型合并中...";
					}
					if (App.Language.Equals("en-US")) {
						msg = "In model merges...";
					}
					this.maskProcess.Background = ResourceDefine.淡蓝色;
					this.IsShowMaskAlways = true;
				break;
			case "multi_model_merge_doing":
                    if (App.Language.Equals("zh-CN")) {
						msg = "模型合并中...";
					}
					if (App.Language.Equals("en-US")) {
						msg = "In model merges...";
					}
					this.maskProcess.Background = ResourceDefine.淡蓝色;
					this.IsShowMaskAlways = true;
				break;
			case "multi_model_merge_success":
                    if (App.Language.Equals("zh-CN")) {
						msg = "模型合并成功，正在后台上传";
					}
					if (App.Language.Equals("en-US")) {
						msg = "The model is merged successfully and is uploaded in the background";
					}
					this.maskProcess.Background = ResourceDefine.状态_绿色;
					this.IsShowMaskAlways = false;
				break;
			case "multi_model_merge_fail":
                    if (App.Language.Equals("zh-CN")) {
						msg = "模型合并失败，请重试";
					}
					if (App.Language.Equals("en-US")) {
						msg = "Model merge failed, please try again";
					}
					this.maskProcess.Background = ResourceDefine.状态_红色;
					this.IsShowMaskAlways = false;
				break;

			case "multi_model_diff_start":
                    if (App.Language.Equals("zh-CN")) {
						msg = "模型对比中...";
					}
					if (App.Language.Equals("en-US")) {
						msg = "Model contrast in...";
					}
					this.maskProcess.Background = ResourceDefine.淡蓝色;
					this.IsShowMaskAlways = true;
				break;
			case "multi_model_diff_doing":
                    if (App.Language.Equals("zh-CN")) {
						msg = "模型对比中...";
					}
					if (App.Language.Equals("en-US")) {
						msg = "Model contrast in...";
					}
					this.maskProcess.Background = ResourceDefine.淡蓝色;
					this.IsShowMaskAlways = true;
				break;
			case "multi_model_diff_success":
                    if (App.Language.Equals("zh-CN")) {
						msg = "模型对比成功，正在后台上传";
					}
					if (App.Language.Equals("en-US")) {
						msg = "The model is compared successfully and is uploaded in the background";
					}
					this.maskProcess.Background = ResourceDefine.状态_绿色;
					this.IsShowMaskAlways = false;
				break;
			case "multi_model_diff_fail":
                    if (App.Language.Equals("zh-CN")) {
						msg = "模型对比失败，请重试";
					}
					if (App.Language.Equals("en-US")) {
						msg = "Model contrast failed, please try again";
					}
					this.maskProcess.Background = ResourceDefine.状态_红色;
					this.IsShowMaskAlways = false;
				break;
			}
			maskGrid.Visibility = showOrHide ? Visibility.Visible : Visibility.Collapsed;
			if (msg != null) {
				maskGridProgress.Content = msg;
			}
			//Size
			maskProcess.Width = maskBox.ActualWidth * proces / 100;

		}

		#endregion

		#region Diff Model

		/// <summary>
		/// Mirrors the merge handler, but records DiffModel and starts the compare worker.
		/// </summary>
		private void btnCompareModels_MouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e) {
			AppData.selectAllById();
			if (this.btnCompareModels.Selected && checkLicense() && checkUploadPermit()) {

				if ("false".Equals(AppData.isTransformationModel)) {
					//打开授权时间窗口
					this.authorizedTimeGrid.Visibility = Visibility.Visible;
					AuhthorizedTimeFormItem.LoadAuthorizedTimeInfo();
					this.MuiltModelActionType = MuiltModelActionTypeDefine.DiffModel;

				} else {
					//执行模型对比动作
					this.MuiltModelActionType = MuiltModelActionTypeDefine.DiffModel;
					backgroundWorkerCompareModel.RunWorkerAsync();
				}

			}
		}

		#endregion

		#region 基本辅助方法
		/// <summary>
		/// Cloud mode needs no permission check. Otherwise the selected project's id is passed as
		/// text; with no project selected it is null, and the overload returns false without a
		/// message.
		/// </summary>
		private bool checkUploadPermit() {
			if (AppData.IsApiKind2Cloud) {
				return true;
			}
			string projectid = this.SelectedProjectInfo == null ? null : this.SelectedProjectInfo.id + "";
			return this.checkUploadPermit(projectid, AppData.MyInfo.id);
		}

		/// <summary>
		/// Asks BdipApi for the global "create" authority on the project. A failed request and a
		/// denied permit both return false and show a message in zh-CN or en-US; for other
		/// languages the message is empty.
		/// </summary>
		private bool checkUploadPermit(string projectid, long userid) {
			if (string.IsNullOrEmpty(projectid))
				return false;
			if (AppData.IsApiKind2Cloud) {
				return true;
			}
			bool cloudRet = false;
			//云端验证
			ResultEntity resultloud = BdipApi.ModelAuthority_selectGlobalAuthority(projectid, userid, "create", "1");
			if (resultloud.ReadIsOk()) {
				ModelAuthorityEntity m = JsonHelper.Deserialize<ModelAuthorityEntity>(resultloud.data);
				cloudRet = m.bePermit;
			}
			if (!cloudRet) {
				//提示
				string tmpMsg = "";
				if (App.Language.Equals("zh-CN")) {
					tmpMsg = "你无权上传模型到该项目";
				}
				if (App.Language.Equals("en-US")) {
					tmpMsg = "You have no right to upload the model to the project.";
				}
				MessageBoxHelper.ShowMessageBox("", tmpMsg, System.Windows.Forms.MessageBoxIcon.Hand);

			}
			return cloudRet;

		}
		#endregion

		/// <summary>
		/// A missing or inactive license opens the license panel and returns false, which stops the
		/// merge or compare click.
		/// </summary>
		private bool checkLicense() {
			LicenseInfo NewLicenseInfo = BimApp.GetLicenseInfo();
			if (NewLicenseInfo == null || NewLicenseInfo.IsActivated == false) {
				licenseGrid.Visibility = Visibility.Visible;
				licenseFormItem.LoadAuthorLicenseInfo();
				return false;
			}
			return true;
		}

		/// <summary>
		/// Covers manual edits as well as names rebuilt by RefeshSelectedDataList, so the buttons
		/// turn off when the name is emptied.
		/// </summary>
		private void multiModelName_TextChanged(object sender, TextChangedEventArgs e) {
			this.RefreshMergeButton();
		}

		/// <summary>
		/// Clicks hide the mask only after a success or fail event has cleared IsShowMaskAlways.
		/// </summary>
		private void maskGrid_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
			if (!this.IsShowMaskAlways) {
				this.maskGrid.Visibility = Visibility.Collapsed;
			}
		}

		private void btnLicenseInfo_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
			licenseGrid.Visibility = Visibility.Visible;
			licenseFormItem.LoadAuthorLicenseInfo();
		}

		private void btnHelpVideoMergeModel_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
			BrowserHelper.OpenBrowserUrl(AppData.HelpVideoUrlMergeModel);
		}

		private void btnHelpVideoDiffModel_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
			BrowserHelper.OpenBrowserUrl(AppData.HelpVideoUrlDiffModel);
		}

		/// <summary>
		/// Only "command_cancel" is handled, and it closes the license panel.
		/// </summary>
		private void licenseFormItem_OnClickMouse(string eventCode, object data, object sender, EventArgs e) {
			if ("command_cancel" == eventCode) {
				licenseGrid.Visibility = Visibility.Collapsed;
			}
		}

		private void btnHelpVideo_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {

		}

		/// <summary>
		/// Only "command_cancel" is handled, and it closes the authorized-time panel.
		/// </summary>
		private void AuthorizedTimeFormItem_OnClickMouse(string eventCode, object data, object sender, EventArgs e) {
			if ("command_cancel" == eventCode) {
				this.authorizedTimeGrid.Visibility = Visibility.Collapsed;
			}
		}

		/// <summary>
		/// Opens the same authorized-time panel that the merge and compare handlers open when
		/// isTransformationModel is "false".
		/// </summary>
		private void btnAccountNumber_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
			this.authorizedTimeGrid.Visibility = Visibility.Visible;
			AuhthorizedTimeFormItem.LoadAuthorizedTimeInfo();
		}
	}
}
