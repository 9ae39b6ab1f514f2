/*
 * Left-side menu entry driven by the mouse: entering or leaving changes opacity and hover state,
 * and a left click selects the item and raises a "menu_click_selected" event carrying the
 * control's Name. The Hover, Selected and ImageCode setters each pass the current image code,
 * selection and hover into ChangeMenuImage, so a change to any of the three recomputes the icon.
 * The label text brush follows hover or selection.
 */
using ZenlaVia.Core.Commons;
using System.Windows.Input;
using ZenlaVia.Core;

namespace RenreVia.UI.UC.Menu
{
    /// <summary>
    /// LeftMenuItem.xaml 的交互逻辑
    /// </summary>
    public partial class LeftMenuItem : BaseUserControl
    {
        /// <summary>
        /// Kept apart from Selected so an unselected item can still show the highlighted icon while
        /// the pointer is over it.
        /// </summary>
        private bool hover = false;
        /// <summary>
        /// When false, a mouse click never selects the item, though DoClick can still be called
        /// directly.
        /// </summary>
        private bool selectedEnable = true;
        public bool SelectedEnable { get => selectedEnable; set => selectedEnable = value; }
        public LeftMenuItem()
        {
            InitializeComponent();
            MouseLeftButtonDown += LeftMenuItem_MouseLeftButtonDown;
            MouseEnter += LeftMenuItem_MouseEnter;
            MouseLeave += LeftMenuItem_MouseLeave;
        }

        private void LeftMenuItem_MouseLeave(object sender, MouseEventArgs e)
        {
            Opacity = 0.95;
            Hover = false;
        }

        private void LeftMenuItem_MouseEnter(object sender, MouseEventArgs e)
        {
            Opacity = 1;
            Hover = true;
        }

        private void LeftMenuItem_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // The flag is cleared on every left click, even one that is then ignored because the
            // item is already selected or disabled.
            AppData.isClickProjectInfo = false;
            if (!Selected && SelectedEnable)
            {
                DoClick(sender, e);
            }

        }

        /// <summary>
        /// Callable from code with no event arguments, and it skips the Selected and SelectedEnable
        /// checks. Selected is set before the event is raised, so handlers already see this item as
        /// selected.
        /// </summary>
        public void DoClick(object sender = null, MouseButtonEventArgs e = null)
        {
            AppData.RefreshOnlineEntity();
            Selected = true;
            OnClickMouseInvoke("menu_click_selected", Name, sender, e);
        }

        public bool Hover
        {
            get { return hover; }
            set
            {
                hover = value;
                // A selected item keeps the highlighted text brush when the pointer leaves.
                if (value || Selected)
                {
                    labelName.Foreground = ResourceDefine.菜单文字_选中_白色;
                }
                else {
                    labelName.Foreground = ResourceDefine.菜单文字_默认_灰色;
                }
                ChangeMenuImage(this.imageCode, selected, hover);
            }
        }

        public override bool Selected
        {
            get
            {
                return base.Selected;
            }
            set
            {
                if (value)
                {
                    labelName.Foreground = ResourceDefine.菜单文字_选中_白色;
                }
                else
                {
                    labelName.Foreground = ResourceDefine.菜单文字_默认_灰色;
                }
                // The incoming value is passed rather than read back, because base.Selected is
                // assigned only after this call.
                ChangeMenuImage(this.imageCode, value, hover);
                base.Selected = value;
            }
        }

       public override string ImageCode
        {
            get { return imageCode; }
            set {
                base.ImageCode = value;
                // After the base stores the code, the icon is recomputed with the current
                // selection and hover, so a new code shows at once.
                ChangeMenuImage(imageCode, selected, hover);
            }
        }

        /// <summary>
        /// 决定菜单显示的image
        /// </summary>
        public void ChangeMenuImage(string imageCode, bool selected, bool hover)
        {
            // An image code not listed here leaves StatusImage unchanged. For each listed code,
            // being selected or hovered picks the first resource and otherwise the second.
            switch (imageCode)
            {
                case "model":
                    StatusImage = (selected || hover) ? ResourceDefine.图标_菜单_模型hover : ResourceDefine.图标_菜单_模型;
                    break;
                case "config":
                    StatusImage = (selected || hover) ? ResourceDefine.图标_菜单_配置hover : ResourceDefine.图标_菜单_配置;
                    break;
                case "userinfo":
                    // Both branches give the same resource, so this icon does not change with
                    // state; the same holds for link_bdipcloud.
                    StatusImage = (selected || hover) ? ResourceDefine.用户头像 : ResourceDefine.用户头像;
                    break;
                case "modelupload":
                    StatusImage = (selected || hover) ? ResourceDefine.图标_菜单_上传hover : ResourceDefine.图标_菜单_上传;
                    break;
                case "multimodel":
                    StatusImage = (selected || hover) ? ResourceDefine.图标_菜单_多模操作hover : ResourceDefine.图标_菜单_多模操作;
                    break;
                case "dwg":
                    StatusImage = (selected || hover) ? ResourceDefine.图标_菜单_DWGhover : ResourceDefine.图标_菜单_DWG;
                    break;
                case "extractmodel":
                    StatusImage = (selected || hover) ? ResourceDefine.图标_菜单_拆模hover : ResourceDefine.图标_菜单_拆模;
                    break;
                case "logout":
                    StatusImage = (selected || hover) ? ResourceDefine.图标_注销hover : ResourceDefine.图标_注销;
                    break;
                case "link_bdipcloud":
                    StatusImage = (selected || hover) ? ResourceDefine.YD图标_进入平台 : ResourceDefine.YD图标_进入平台;
                    break;
                case "about":
                    // The flag is read each time this method runs, and when it is set the
                    // version-update icon pair is used.
                    if (AppData.IsLocalVersionEntityNew)
                    {
                        StatusImage = (selected || hover) ? ResourceDefine.图标_菜单_关于_版本更新hover : ResourceDefine.图标_菜单_关于_版本更新;
                    }
                    else
                    {
                        StatusImage = (selected || hover) ? ResourceDefine.图标_菜单_关于hover : ResourceDefine.图标_菜单_关于;
                    }  
                    break;
            }
        }
    }
  
}
