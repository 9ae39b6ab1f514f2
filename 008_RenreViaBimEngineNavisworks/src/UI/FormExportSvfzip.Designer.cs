namespace RenreVia.BimEngine.Navisworks.UI
{
    partial class FormExportSvfzip
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormExportSvfzip));
            this.btnOK = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.groupBoxModelTree = new System.Windows.Forms.GroupBox();
            this.textBoxSelectedTreeNodeName = new System.Windows.Forms.TextBox();
            this.buttonCancelTreeNodeModify = new System.Windows.Forms.Button();
            this.buttonSubmitTreeNodeModify = new System.Windows.Forms.Button();
            this.textBoxTreeNodeName = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.labelSelectedTreeNodeName = new System.Windows.Forms.Label();
            this.labelOptions = new System.Windows.Forms.Label();
            this.groupBoxFeatures = new System.Windows.Forms.GroupBox();
            this.gpExclude = new System.Windows.Forms.GroupBox();
            this.cbExcludeUnselectedElements = new System.Windows.Forms.CheckBox();
            this.cbExcludeModelPoints = new System.Windows.Forms.CheckBox();
            this.cbExcludeLines = new System.Windows.Forms.CheckBox();
            this.cbExcludeElementProperties = new System.Windows.Forms.CheckBox();
            this.gpGeneral = new System.Windows.Forms.GroupBox();
            this.cbVisualStyle = new System.Windows.Forms.ComboBox();
            this.lblVisualStyle = new System.Windows.Forms.Label();
            this.buttonSetting = new System.Windows.Forms.Button();
            this.lvFeatures = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.labelUserInfo = new System.Windows.Forms.Label();
            this.labelLocalModelPathText = new System.Windows.Forms.Label();
            this.radioButtonModelExtend3 = new System.Windows.Forms.RadioButton();
            this.radioButtonModelUpdate2 = new System.Windows.Forms.RadioButton();
            this.radioButtonModelCreate1 = new System.Windows.Forms.RadioButton();
            this.labelUploadMode = new System.Windows.Forms.Label();
            this.listBoxProjectInfo = new System.Windows.Forms.ListBox();
            this.textBoxTreeid = new System.Windows.Forms.TextBox();
            this.labelMenu = new System.Windows.Forms.Label();
            this.textBoxProjectid = new System.Windows.Forms.TextBox();
            this.labelProjectText = new System.Windows.Forms.Label();
            this.labelProject = new System.Windows.Forms.Label();
            this.treeViewTreeMenu = new System.Windows.Forms.TreeView();
            this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.buttonViewModel = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.btnLicense = new System.Windows.Forms.Button();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.buttonUpload = new System.Windows.Forms.Button();
            this.buttonAboutUs = new System.Windows.Forms.Button();
            this.btn_authorizedTime = new System.Windows.Forms.Button();
            this.groupBox1.SuspendLayout();
            this.groupBoxModelTree.SuspendLayout();
            this.groupBoxFeatures.SuspendLayout();
            this.gpExclude.SuspendLayout();
            this.gpGeneral.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.groupBoxModelTree);
            this.groupBox1.Controls.Add(this.labelOptions);
            this.groupBox1.Controls.Add(this.groupBoxFeatures);
            this.groupBox1.Controls.Add(this.buttonSetting);
            this.groupBox1.Controls.Add(this.lvFeatures);
            this.groupBox1.Controls.Add(this.labelUserInfo);
            this.groupBox1.Controls.Add(this.labelLocalModelPathText);
            this.groupBox1.Controls.Add(this.radioButtonModelExtend3);
            this.groupBox1.Controls.Add(this.radioButtonModelUpdate2);
            this.groupBox1.Controls.Add(this.radioButtonModelCreate1);
            this.groupBox1.Controls.Add(this.labelUploadMode);
            this.groupBox1.Controls.Add(this.listBoxProjectInfo);
            this.groupBox1.Controls.Add(this.textBoxTreeid);
            this.groupBox1.Controls.Add(this.labelMenu);
            this.groupBox1.Controls.Add(this.textBoxProjectid);
            this.groupBox1.Controls.Add(this.labelProjectText);
            this.groupBox1.Controls.Add(this.labelProject);
            this.groupBox1.Controls.Add(this.treeViewTreeMenu);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // groupBoxModelTree
            // 
            this.groupBoxModelTree.Controls.Add(this.textBoxSelectedTreeNodeName);
            this.groupBoxModelTree.Controls.Add(this.buttonCancelTreeNodeModify);
            this.groupBoxModelTree.Controls.Add(this.buttonSubmitTreeNodeModify);
            this.groupBoxModelTree.Controls.Add(this.textBoxTreeNodeName);
            this.groupBoxModelTree.Controls.Add(this.label3);
            this.groupBoxModelTree.Controls.Add(this.labelSelectedTreeNodeName);
            resources.ApplyResources(this.groupBoxModelTree, "groupBoxModelTree");
            this.groupBoxModelTree.Name = "groupBoxModelTree";
            this.groupBoxModelTree.TabStop = false;
            // 
            // textBoxSelectedTreeNodeName
            // 
            resources.ApplyResources(this.textBoxSelectedTreeNodeName, "textBoxSelectedTreeNodeName");
            this.textBoxSelectedTreeNodeName.Name = "textBoxSelectedTreeNodeName";
            this.textBoxSelectedTreeNodeName.ReadOnly = true;
            // 
            // buttonCancelTreeNodeModify
            // 
            resources.ApplyResources(this.buttonCancelTreeNodeModify, "buttonCancelTreeNodeModify");
            this.buttonCancelTreeNodeModify.Name = "buttonCancelTreeNodeModify";
            this.buttonCancelTreeNodeModify.UseVisualStyleBackColor = true;
            this.buttonCancelTreeNodeModify.Click += new System.EventHandler(this.buttonCancelTreeNodeModify_Click);
            // 
            // buttonSubmitTreeNodeModify
            // 
            resources.ApplyResources(this.buttonSubmitTreeNodeModify, "buttonSubmitTreeNodeModify");
            this.buttonSubmitTreeNodeModify.Name = "buttonSubmitTreeNodeModify";
            this.buttonSubmitTreeNodeModify.UseVisualStyleBackColor = true;
            this.buttonSubmitTreeNodeModify.Click += new System.EventHandler(this.buttonSubmitTreeNodeModify_Click);
            // 
            // textBoxTreeNodeName
            // 
            resources.ApplyResources(this.textBoxTreeNodeName, "textBoxTreeNodeName");
            this.textBoxTreeNodeName.Name = "textBoxTreeNodeName";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // labelSelectedTreeNodeName
            // 
            resources.ApplyResources(this.labelSelectedTreeNodeName, "labelSelectedTreeNodeName");
            this.labelSelectedTreeNodeName.Name = "labelSelectedTreeNodeName";
            // 
            // labelOptions
            // 
            resources.ApplyResources(this.labelOptions, "labelOptions");
            this.labelOptions.Name = "labelOptions";
            // 
            // groupBoxFeatures
            // 
            this.groupBoxFeatures.Controls.Add(this.gpExclude);
            this.groupBoxFeatures.Controls.Add(this.gpGeneral);
            resources.ApplyResources(this.groupBoxFeatures, "groupBoxFeatures");
            this.groupBoxFeatures.Name = "groupBoxFeatures";
            this.groupBoxFeatures.TabStop = false;
            // 
            // gpExclude
            // 
            this.gpExclude.Controls.Add(this.cbExcludeUnselectedElements);
            this.gpExclude.Controls.Add(this.cbExcludeModelPoints);
            this.gpExclude.Controls.Add(this.cbExcludeLines);
            this.gpExclude.Controls.Add(this.cbExcludeElementProperties);
            resources.ApplyResources(this.gpExclude, "gpExclude");
            this.gpExclude.Name = "gpExclude";
            this.gpExclude.TabStop = false;
            // 
            // cbExcludeUnselectedElements
            // 
            resources.ApplyResources(this.cbExcludeUnselectedElements, "cbExcludeUnselectedElements");
            this.cbExcludeUnselectedElements.Name = "cbExcludeUnselectedElements";
            this.cbExcludeUnselectedElements.UseVisualStyleBackColor = true;
            // 
            // cbExcludeModelPoints
            // 
            resources.ApplyResources(this.cbExcludeModelPoints, "cbExcludeModelPoints");
            this.cbExcludeModelPoints.Name = "cbExcludeModelPoints";
            this.cbExcludeModelPoints.UseVisualStyleBackColor = true;
            // 
            // cbExcludeLines
            // 
            resources.ApplyResources(this.cbExcludeLines, "cbExcludeLines");
            this.cbExcludeLines.Name = "cbExcludeLines";
            this.cbExcludeLines.UseVisualStyleBackColor = true;
            // 
            // cbExcludeElementProperties
            // 
            resources.ApplyResources(this.cbExcludeElementProperties, "cbExcludeElementProperties");
            this.cbExcludeElementProperties.Name = "cbExcludeElementProperties";
            this.cbExcludeElementProperties.UseVisualStyleBackColor = true;
            // 
            // gpGeneral
            // 
            this.gpGeneral.Controls.Add(this.cbVisualStyle);
            this.gpGeneral.Controls.Add(this.lblVisualStyle);
            resources.ApplyResources(this.gpGeneral, "gpGeneral");
            this.gpGeneral.Name = "gpGeneral";
            this.gpGeneral.TabStop = false;
            // 
            // cbVisualStyle
            // 
            this.cbVisualStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbVisualStyle.FormattingEnabled = true;
            resources.ApplyResources(this.cbVisualStyle, "cbVisualStyle");
            this.cbVisualStyle.Name = "cbVisualStyle";
            // 
            // lblVisualStyle
            // 
            resources.ApplyResources(this.lblVisualStyle, "lblVisualStyle");
            this.lblVisualStyle.Name = "lblVisualStyle";
            // 
            // buttonSetting
            // 
            resources.ApplyResources(this.buttonSetting, "buttonSetting");
            this.buttonSetting.Name = "buttonSetting";
            this.buttonSetting.UseVisualStyleBackColor = true;
            this.buttonSetting.Click += new System.EventHandler(this.buttonSetting_Click);
            // 
            // lvFeatures
            // 
            this.lvFeatures.Activation = System.Windows.Forms.ItemActivation.OneClick;
            resources.ApplyResources(this.lvFeatures, "lvFeatures");
            this.lvFeatures.CheckBoxes = true;
            this.lvFeatures.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
            this.lvFeatures.FullRowSelect = true;
            this.lvFeatures.GridLines = true;
            this.lvFeatures.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lvFeatures.HideSelection = false;
            this.lvFeatures.HoverSelection = true;
            this.lvFeatures.Name = "lvFeatures";
            this.lvFeatures.UseCompatibleStateImageBehavior = false;
            this.lvFeatures.View = System.Windows.Forms.View.Details;
            this.lvFeatures.SizeChanged += new System.EventHandler(this.lvFeatures_SizeChanged);
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // labelUserInfo
            // 
            resources.ApplyResources(this.labelUserInfo, "labelUserInfo");
            this.labelUserInfo.Name = "labelUserInfo";
            // 
            // labelLocalModelPathText
            // 
            resources.ApplyResources(this.labelLocalModelPathText, "labelLocalModelPathText");
            this.labelLocalModelPathText.Name = "labelLocalModelPathText";
            // 
            // radioButtonModelExtend3
            // 
            resources.ApplyResources(this.radioButtonModelExtend3, "radioButtonModelExtend3");
            this.radioButtonModelExtend3.Name = "radioButtonModelExtend3";
            this.radioButtonModelExtend3.UseVisualStyleBackColor = true;
            // 
            // radioButtonModelUpdate2
            // 
            resources.ApplyResources(this.radioButtonModelUpdate2, "radioButtonModelUpdate2");
            this.radioButtonModelUpdate2.Name = "radioButtonModelUpdate2";
            this.radioButtonModelUpdate2.UseVisualStyleBackColor = true;
            // 
            // radioButtonModelCreate1
            // 
            resources.ApplyResources(this.radioButtonModelCreate1, "radioButtonModelCreate1");
            this.radioButtonModelCreate1.Checked = true;
            this.radioButtonModelCreate1.Name = "radioButtonModelCreate1";
            this.radioButtonModelCreate1.TabStop = true;
            this.radioButtonModelCreate1.UseVisualStyleBackColor = true;
            // 
            // labelUploadMode
            // 
            resources.ApplyResources(this.labelUploadMode, "labelUploadMode");
            this.labelUploadMode.Name = "labelUploadMode";
            // 
            // listBoxProjectInfo
            // 
            resources.ApplyResources(this.listBoxProjectInfo, "listBoxProjectInfo");
            this.listBoxProjectInfo.FormattingEnabled = true;
            this.listBoxProjectInfo.Name = "listBoxProjectInfo";
            this.listBoxProjectInfo.SelectedIndexChanged += new System.EventHandler(this.listBoxProjectInfo_SelectedIndexChanged);
            // 
            // textBoxTreeid
            // 
            resources.ApplyResources(this.textBoxTreeid, "textBoxTreeid");
            this.textBoxTreeid.Name = "textBoxTreeid";
            this.textBoxTreeid.ReadOnly = true;
            // 
            // labelMenu
            // 
            resources.ApplyResources(this.labelMenu, "labelMenu");
            this.labelMenu.Name = "labelMenu";
            // 
            // textBoxProjectid
            // 
            resources.ApplyResources(this.textBoxProjectid, "textBoxProjectid");
            this.textBoxProjectid.Name = "textBoxProjectid";
            this.textBoxProjectid.ReadOnly = true;
            // 
            // labelProjectText
            // 
            resources.ApplyResources(this.labelProjectText, "labelProjectText");
            this.labelProjectText.Name = "labelProjectText";
            // 
            // labelProject
            // 
            resources.ApplyResources(this.labelProject, "labelProject");
            this.labelProject.Name = "labelProject";
            // 
            // treeViewTreeMenu
            // 
            resources.ApplyResources(this.treeViewTreeMenu, "treeViewTreeMenu");
            this.treeViewTreeMenu.ContextMenuStrip = this.contextMenuStrip1;
            this.treeViewTreeMenu.Name = "treeViewTreeMenu";
            this.treeViewTreeMenu.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeViewTreeMenu_AfterSelect);
            this.treeViewTreeMenu.MouseDown += new System.Windows.Forms.MouseEventHandler(this.treeViewTreeMenu_MouseDown);
            // 
            // contextMenuStrip1
            // 
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            resources.ApplyResources(this.contextMenuStrip1, "contextMenuStrip1");
            // 
            // buttonViewModel
            // 
            resources.ApplyResources(this.buttonViewModel, "buttonViewModel");
            this.buttonViewModel.Name = "buttonViewModel";
            this.buttonViewModel.UseVisualStyleBackColor = true;
            this.buttonViewModel.Click += new System.EventHandler(this.buttonViewModel_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnLicense
            // 
            resources.ApplyResources(this.btnLicense, "btnLicense");
            this.btnLicense.Name = "btnLicense";
            this.btnLicense.UseVisualStyleBackColor = true;
            this.btnLicense.Click += new System.EventHandler(this.btnLicense_Click);
            // 
            // buttonUpload
            // 
            resources.ApplyResources(this.buttonUpload, "buttonUpload");
            this.buttonUpload.Name = "buttonUpload";
            this.buttonUpload.UseVisualStyleBackColor = true;
            this.buttonUpload.Click += new System.EventHandler(this.buttonUpload_Click);
            // 
            // buttonAboutUs
            // 
            resources.ApplyResources(this.buttonAboutUs, "buttonAboutUs");
            this.buttonAboutUs.Name = "buttonAboutUs";
            this.buttonAboutUs.UseVisualStyleBackColor = true;
            this.buttonAboutUs.Click += new System.EventHandler(this.buttonAboutUs_Click);
            // 
            // btn_authorizedTime
            // 
            resources.ApplyResources(this.btn_authorizedTime, "btn_authorizedTime");
            this.btn_authorizedTime.Name = "btn_authorizedTime";
            this.btn_authorizedTime.UseVisualStyleBackColor = true;
            this.btn_authorizedTime.Click += new System.EventHandler(this.button1_Click);
            // 
            // FormExportSvfzip
            // 
            this.AcceptButton = this.btnOK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.btn_authorizedTime);
            this.Controls.Add(this.buttonAboutUs);
            this.Controls.Add(this.buttonUpload);
            this.Controls.Add(this.btnLicense);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.buttonViewModel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormExportSvfzip";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormExportSvfzip_FormClosing);
            this.Load += new System.EventHandler(this.FormExport_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBoxModelTree.ResumeLayout(false);
            this.groupBoxModelTree.PerformLayout();
            this.groupBoxFeatures.ResumeLayout(false);
            this.gpExclude.ResumeLayout(false);
            this.gpExclude.PerformLayout();
            this.gpGeneral.ResumeLayout(false);
            this.gpGeneral.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.SaveFileDialog saveFileDialog1;
        private System.Windows.Forms.Button btnLicense;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.ListView lvFeatures;
        private System.Windows.Forms.Label labelOptions;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.Button buttonViewModel;
        private System.Windows.Forms.ListBox listBoxProjectInfo;
        private System.Windows.Forms.TreeView treeViewTreeMenu;
        private System.Windows.Forms.Button buttonUpload;
        private System.Windows.Forms.Label labelProject;
        private System.Windows.Forms.TextBox textBoxTreeid;
        private System.Windows.Forms.Label labelMenu;
        private System.Windows.Forms.TextBox textBoxProjectid;
        private System.Windows.Forms.Label labelProjectText;
        private System.Windows.Forms.RadioButton radioButtonModelExtend3;
        private System.Windows.Forms.RadioButton radioButtonModelUpdate2;
        private System.Windows.Forms.RadioButton radioButtonModelCreate1;
        private System.Windows.Forms.Label labelUploadMode;
        private System.Windows.Forms.Label labelLocalModelPathText;
        private System.Windows.Forms.Label labelUserInfo;
        private System.Windows.Forms.Button buttonSetting;
        private System.Windows.Forms.Button buttonAboutUs;
        private System.Windows.Forms.GroupBox groupBoxModelTree;
        private System.Windows.Forms.Button buttonCancelTreeNodeModify;
        private System.Windows.Forms.Button buttonSubmitTreeNodeModify;
        private System.Windows.Forms.TextBox textBoxTreeNodeName;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
        private System.Windows.Forms.Label labelSelectedTreeNodeName;
        private System.Windows.Forms.TextBox textBoxSelectedTreeNodeName;
        private System.Windows.Forms.GroupBox groupBoxFeatures;
        private System.Windows.Forms.GroupBox gpExclude;
        private System.Windows.Forms.CheckBox cbExcludeLines;
        private System.Windows.Forms.CheckBox cbExcludeElementProperties;
        private System.Windows.Forms.GroupBox gpGeneral;
        private System.Windows.Forms.ComboBox cbVisualStyle;
        private System.Windows.Forms.Label lblVisualStyle;
        private System.Windows.Forms.CheckBox cbExcludeUnselectedElements;
        private System.Windows.Forms.CheckBox cbExcludeModelPoints;
        private System.Windows.Forms.Button btn_authorizedTime;
    }
}
