/*
 * Hosts the content panels in panelList and shows one at a time. Assigning KeyCode makes the child
 * with a matching KeyCode visible and collapses the rest. The parameterless BindData refreshes a
 * fixed set of five panels. The PanelCode and string overloads refresh only the panel named,
 * without changing which one is visible. SetPanelDataContext pushes an object into the data
 * context of the matching panels.
 */
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Utils;
using System.Windows;
using System.Windows.Controls;
using static RenreVia.UI.UC.BaseUserControl;

namespace RenreVia.UI.UC.Panel
{
    /// <summary>
    /// RightMainPanel.xaml 的交互逻辑
    /// </summary>
    public partial class RightMainPanel : BaseUserControl
    {
        public RightMainPanel()
        {
            InitializeComponent();

            // The version text comes from the application settings, with a "V" prefix.
            labelVersion.Content = "V" + Properties.Settings.Default.AppVersion;

        }

        /// <summary>
        /// Unlike the menu, this setter has no equality check: every assignment, even of the same
        /// value, re-runs ChangePanel before storing the code.
        /// </summary>
        public override string KeyCode
        {
            get
            {
                return base.KeyCode;
            }
            set
            {
                ChangePanel(value);
                base.KeyCode = value;
            }
        }

        public void ChangePanel(string keyCode)
        {
            // If no child's KeyCode matches, every panel is collapsed; a child that is not a
            // BaseUserControl makes the cast give null and the comparison throw.
            foreach (var item in panelList.Children)
            {
                var bcontrol = item as BaseUserControl;
                if (keyCode == bcontrol.KeyCode)
                {
                    bcontrol.Visibility = Visibility.Visible;
                }
                else
                {
                    bcontrol.Visibility = Visibility.Collapsed;
                }
            }
        }

        //绑定数据,刷新数据
        public void BindData(bool clean = false)
        {
            // panelProject, panelConfig, panelDwg and panelMessage are not refreshed by this
            // overload.
            panelModel.BindData(clean);
            panelMyInfo.BindData(clean);
            panelAbout.BindData(clean);
            panelModelUpload.BindData(clean);
            panelMultiModel.BindData(clean);
        }

        /// <summary>
        /// 根据Code来绑定
        /// </summary>
        /// <param name="panelCode"></param>
        public void BindData(ConstantDefine.PanelCode panelCode, bool clean = false)
        {
            // None, state, exit, extractmodel and any unlisted value refresh nothing; this
            // overload has no case for the message panel.
            switch (panelCode)
            {
                case ConstantDefine.PanelCode.None:
                    break;
                case ConstantDefine.PanelCode.state:
                    break;
                case ConstantDefine.PanelCode.project:
                    panelProject.BindData(clean);
                    break;
                case ConstantDefine.PanelCode.model:
                    panelModel.BindData(clean);
                    break;
                case ConstantDefine.PanelCode.config:
                    panelConfig.BindData(clean);
                    break;
                case ConstantDefine.PanelCode.about:
                    panelAbout.BindData(clean);
                    break;
                case ConstantDefine.PanelCode.userinfo:
                    panelMyInfo.BindData(clean);
                    break;
                case ConstantDefine.PanelCode.exit:
                    break;
                case ConstantDefine.PanelCode.modelupload://模型上传
                    panelModelUpload.BindData(clean);
                    break;
                case ConstantDefine.PanelCode.multimodel://多模操作
                    panelMultiModel.BindData(clean);
                    break;
                case ConstantDefine.PanelCode.dwg:
                    panelDwg.BindData(clean);
                    break;
                case ConstantDefine.PanelCode.extractmodel://模型拆分
                    break;
                default:
                    break;
            }
        }


        /// <summary>
        /// 根据KeyCode来绑定，不带页面切换功能
        /// </summary>
        /// <param name="keyCode"></param>
        public void BindData(string keyCode,bool clean = false)
        {
            // Keys are compared case-sensitively, so "Model" falls to default and refreshes
            // nothing; "message" is reachable only through this overload.
            switch (keyCode)
            {                
                case "project":
                    panelProject.BindData(clean);
                    break;
                case "model":
                    panelModel.BindData(clean);
                    break;
                case "config":
                    panelConfig.BindData(clean);
                    break;
                case "about":
                    panelAbout.BindData(clean);
                    break;
                case "userinfo":
                    panelMyInfo.BindData(clean);
                    break;
                case "message":
                    panelMessage.BindData(clean);
                    break;
                case "modelupload":
                    panelModelUpload.BindData(clean);
                    break;
                case "multimodel":
                    panelMultiModel.BindData(clean);
                    break;
                case "dwg":
                    panelDwg.BindData(clean);
                    break;
                case "extractmodel"://模型拆分
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// 设置指定的panel的数据
        /// </summary>
        /// <param name="keyCode"></param>
        /// <param name="data"></param>
        public void SetPanelDataContext(string keyCode,object data)
        {
            // Every panel with the matching KeyCode gets the data, not just the first; with no
            // match nothing changes.
            foreach (var item in panelList.Children)
            {
                var bcontrol = item as BaseUserControl;
                if (keyCode == bcontrol.KeyCode)
                {
                    bcontrol.DataContext = data;
                }
            }
        }
    }
}
