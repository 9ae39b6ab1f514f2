/*
 * Builds the sidebar menu and turns clicks on it into named events for listeners. The constructor
 * hooks a click handler onto each LeftMenuItem in menuList and onto the platform-link and logout
 * entries. It also sets the background image, subscribes to LanguageService language broadcasts
 * and applies the current App.Language. An item click runs V_OnClickMouse, which clears the other
 * items and assigns the clicked item's KeyCode to this control's KeyCode. That setter marks the
 * matching item selected and raises "menu_click_selected" so a listener can switch panels. Link
 * and logout clicks go out as their own event codes through OnClickMouseInvoke.
 */
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Utils;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace RenreVia.UI.UC.Menu
{
    /// <summary>
    /// LeftMenu.xaml 的交互逻辑
    /// </summary>
    public partial class LeftMenu : BaseUserControl
    {
        public LeftMenu()
        {
            InitializeComponent();
            this.Background = ResourceDefine.侧边背景色;
            

            //绑定菜单点击事件
            foreach (var item in this.menuList.Children)
            {
                // The check is on the exact runtime type, so a subclass of LeftMenuItem, or any
                // other control placed in menuList, gets no click handler here.
                if (item.GetType() == typeof(LeftMenuItem))
                {
                    var menuItem = item as LeftMenuItem;
                    menuItem.OnClickMouse += V_OnClickMouse;
                }
            }

            //绑定菜单点击事件
            menuLinkBdipCloud.MouseLeftButtonDown += MenuLinkBdipCloud_MouseLeftButtonDown;
            menuLinkBdipCloud.MouseEnter += MenuLinkBdipCloud_MouseEnter;
            menuLinkBdipCloud.MouseLeave += MenuLinkBdipCloud_MouseLeave;

            menuLogout.MouseLeftButtonDown += MenuLogout_MouseLeftButtonDown;
            menuLogout.MouseEnter += MenuLogout_MouseEnter;
            menuLogout.MouseLeave += MenuLogout_MouseLeave;

            // Fill stretches the image to the control's size without keeping its aspect ratio, and
            // UpOnly lets it be enlarged but never shrunk below its natural size.
            imageBg.Source = ResourceDefine.背景图_左边菜单;
            imageBg.Stretch = Stretch.Fill;
            imageBg.StretchDirection = StretchDirection.UpOnly;

            // LanguageService.Instance is a shared instance, so this subscription keeps the menu
            // referenced by it, and every later language broadcast reaches Instance_OnClickMouse.
            LanguageService.Instance.OnClickMouse += Instance_OnClickMouse;

            // Applies the language at construction so the texts match App.Language before any
            // change broadcast arrives.
            LoadChangeLanguage();
        }

        /// <summary>
        /// Sets the seven item texts for whichever of the four culture codes equals App.Language;
        /// an unmatched code leaves the texts from the XAML unchanged. The zh-HK branch writes
        /// LabelText where the other branches write ToolTip.
        /// </summary>
        public void LoadChangeLanguage()
        {
            // Equals is called on App.Language itself, so a null language throws
            // NullReferenceException here.
            if (App.Language.Equals("zh-CN"))
            {
                menuModel.ToolTip = "我的模型";
                menuModelUpload.ToolTip = "模型上传";
                menuConfig.ToolTip = "平台配置";
                menuLinkBdipCloud.ToolTip = "进入平台";
                menuMultiModel.ToolTip = "多模操作";
                menuAbout.ToolTip = "关于";
                menuLogout.ToolTip = "注销";
            }

            if (App.Language.Equals("en-US"))
            {
                menuModel.ToolTip = "My model";
                menuModelUpload.ToolTip = "Model upload";
                menuConfig.ToolTip = "Platform";
                menuLinkBdipCloud.ToolTip = "Enter platform";
                menuMultiModel.ToolTip = "Multi model operation";
                menuAbout.ToolTip = "about";
                menuLogout.ToolTip = "Log out";
            }

            if (App.Language.Equals("zh-HK"))
            {

                menuModel.LabelText = "我的模型";
                menuModelUpload.LabelText = "模型上傳";
                menuConfig.LabelText = "平臺配置";
                menuLinkBdipCloud.LabelText = "進入平臺";
                menuMultiModel.ToolTip = "多模操作";
                menuAbout.LabelText = "關於";
                menuLogout.LabelText = "註銷";
            }

            if (App.Language.Equals("ru-RU"))
            {
                menuModel.ToolTip = "Моя модель\u00A0";
                menuModelUpload.ToolTip = "Загрузка модели";
                menuConfig.ToolTip = "конфигурация платформы\u00A0";
                menuLinkBdipCloud.ToolTip = "выход на платформу";
                menuMultiModel.ToolTip = "многомодельные операции";
                menuAbout.ToolTip = "О";
                menuLogout.ToolTip = "списывать";
            }
        }

        //动态切换语言
        private void Instance_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            // Only the "command_change_lang" event acts, with the new culture code passed in data;
            // the branches repeat LoadChangeLanguage, so a new language or menu item has to be
            // added in both places.
            if ("command_change_lang".Equals(eventCode))
            {
                // data.Equals throws if a language broadcast arrives with null data.
                if (data.Equals("zh-CN"))
                {
                    menuModel.ToolTip = "我的模型";
                    menuModelUpload.ToolTip = "模型上传";
                    menuConfig.ToolTip = "平台配置";
                    menuLinkBdipCloud.ToolTip = "进入平台";
                    menuMultiModel.ToolTip = "多模操作";
                    menuAbout.ToolTip = "关于";
                    menuLogout.ToolTip = "注销";
                }

                if (data.Equals("en-US"))
                {
                    menuModel.ToolTip = "My model";
                    menuModelUpload.ToolTip = "Model upload";
                    menuConfig.ToolTip = "Platform";
                    menuLinkBdipCloud.ToolTip = "Enter platform";
                    menuMultiModel.ToolTip = "Multi model operation";
                    menuAbout.ToolTip = "about";
                    menuLogout.ToolTip = "Log out";
                }
                if (data.Equals("zh-HK"))
                {

                    menuModel.LabelText = "我的模型";
                    menuModelUpload.LabelText = "模型上傳";
                    menuConfig.LabelText = "平臺配置";
                    menuLinkBdipCloud.LabelText = "進入平臺";
                    menuMultiModel.ToolTip = "多模操作";
                    menuAbout.LabelText = "關於";
                    menuLogout.LabelText = "註銷";
                }

                if (data.Equals("ru-RU"))
                {
                    menuModel.ToolTip = "Моя модель\u00A0";
                    menuModelUpload.ToolTip = "Загрузка модели";
                    menuConfig.ToolTip = "конфигурация платформы\u00A0";
                    menuLinkBdipCloud.ToolTip = "выход на платформу";
                    menuMultiModel.ToolTip = "многомодельные операции";
                    menuAbout.ToolTip = "О";
                    menuLogout.ToolTip = "списывать";
                }

            }
        }

        private void MenuLinkBdipCloud_MouseLeave(object sender, MouseEventArgs e)
        {
        }

        private void MenuLinkBdipCloud_MouseEnter(object sender, MouseEventArgs e)
        {
        }

        /// <summary>
        /// Sends no data; what the link opens is decided by whoever subscribes to this control's
        /// OnClickMouse.
        /// </summary>
        private void MenuLinkBdipCloud_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            OnClickMouseInvoke("left_mouse_click_link_bdipcloud", null, sender, e);
            return;
        }

        private void MenuLogout_MouseLeave(object sender, MouseEventArgs e)
        {
        }

        private void MenuLogout_MouseEnter(object sender, MouseEventArgs e)
        {
        }

        private void MenuLogout_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Clearing commandStr before raising the event means that logout listeners already see
            // the cleared value.
            AppData.commandStr = "";//退出的时候清除掉连接数据
            OnClickMouseInvoke("left_mouse_click_logout", null, sender, e);
            return;
        }


        /// <summary>
        /// The setter ignores a value equal to the current one, so clicking the item that is
        /// already selected raises nothing. "extractmodel" still raises the event but leaves the
        /// selection and the stored KeyCode as they were. For example, with "model" current,
        /// setting "extractmodel" keeps "model" highlighted and stored, so setting "extractmodel"
        /// again raises the event a second time.
        /// </summary>
        public override string KeyCode
        {
            get
            {
                return base.KeyCode;
            }
            set
            {
                if (value != KeyCode)
                {
                    if (value != "extractmodel")
                    {
                        // ChangeMenu runs before base.KeyCode is stored, so the highlight is
                        // already updated when the stored code changes.
                        ChangeMenu(value);
                        base.KeyCode = value;
                    }
                    
                    OnClickMouseInvoke("menu_click_selected", value, this, null);
                }
            }
        }


        /// <summary>
        /// data holds the clicked item's Name; every item whose Name differs is deselected, while
        /// the clicked item keeps its state until the KeyCode setter selects it through ChangeMenu.
        /// </summary>
        private void V_OnClickMouse(string eventCode, object data, object sender, EventArgs e)
        {
            string curName = data.ToString();
            //遍历所有的菜单选项
            foreach (var item in this.menuList.Children)
            {
                // The as-cast gives null for a child that is not a LeftMenuItem, and reading Name
                // on it would throw.
                if (curName == (item as LeftMenuItem).Name)
                {
                }
                else
                {
                    var menuItem = item as LeftMenuItem;
                    menuItem.Selected = false;
                }
            }

            // sender must be a BaseUserControl, or the null from the cast makes this line throw.
            string keyCode = (sender as BaseUserControl).KeyCode;

            // This goes through the override setter above, so a click on the current item changes
            // nothing further.
            this.KeyCode = keyCode;
        }

        /// <summary>
        /// 修改菜单选中状态
        /// </summary>
        /// <param name="keyCode"></param>
        public void ChangeMenu(string keyCode)
        {
            // Items whose KeyCode equals keyCode become selected and all others are cleared. A
            // null keyCode matches only items whose KeyCode is null.
            foreach (var item in this.menuList.Children)
            {
                var bcontrol = item as BaseUserControl;
                if (keyCode == bcontrol.KeyCode)
                {
                    bcontrol.Selected = true;
                }
                else
                {
                    bcontrol.Selected = false;
                }
            }
        }

        //刷新用户信息
        public void RefreshUserInfo()
        {
            // Whatever AppData.IsApiKind2Cloud is, both branches end with menuMultiModel and
            // menuDWG visible.
            if (AppData.IsApiKind2Cloud)
            {
                menuMultiModel.Visibility = Visibility.Visible;
                menuDWG.Visibility = Visibility.Visible;
            }
            else
            {
                menuMultiModel.Visibility = Visibility.Visible;
                menuDWG.Visibility = Visibility.Visible;
            }
            // Without user info the label keeps whatever name it showed before.
            if (AppData.MyInfo != null)
            {
                menuUserInfo.LabelText = AppData.MyInfo.lastname;
            }
        }

        /// <summary>
        /// 指定选中某个菜单，并触发相关操作 
        /// </summary>
        /// <param name="keyCode"></param>
        public void DoClickSelectMenu(string keyCode)
        {
            // Matches on ImageCode rather than KeyCode and stops at the first match; if nothing
            // matches, nothing happens, and a child that is not a LeftMenuItem makes the cast
            // throw.
            for (int i = 0; i < menuList.Children.Count; i++)
            {
                LeftMenuItem item = (LeftMenuItem)menuList.Children[i];
                if (item.ImageCode == keyCode)
                {
                    // Passes the item as its own sender with no event args.
                    item.DoClick(item, null);
                    return;
                }
            }
        }
    }
}
