/*
 * A window title-bar control with a server-list button, minimize, maximize and close buttons and a
 * language menu. Mouse enter and leave handlers raise opacity to 1 or drop it to 0.8, and swap a
 * background or image only while the button shows its default image. Click handlers first raise a
 * named event through OnClickMouseInvoke and then act on BelongWindow. The Status setter decides
 * which buttons are visible, and the Loaded handler sets up the language header from
 * AppData.BdipCode and App.Language. The Selected, Hover and ImageCode setters choose the visible
 * Borders and the StatusImage through ChangeMenuImage.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using RenreVia.UI.UC.Panel;
using RenreVia.Utils;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Service;

namespace RenreVia.UI.UC.Bar
{
    /// <summary>
    /// CloseMinMaxBar.xaml 的交互逻辑
    /// </summary>
    public partial class CloseMinMaxBar : BaseUserControl
    {
        /// <summary>
        /// Set only by the constructor that takes a Login panel; it stays null when the
        /// parameterless constructor is used on its own.
        /// </summary>
        private BaseUserControl f1;
        /// <summary>
        /// Backing field for Hover; ChangeMenuImage combines it with selected to choose between a
        /// normal and a hover icon.
        /// </summary>
        bool hover = false;

        /// <summary>
        /// 登录界面引用
        /// </summary>
        public CloseMinMaxBar(RenreVia.UI.UC.Panel.Login frm1) : this()
        {
            // The call to this() runs first, so every handler is already wired before the panel
            // reference is stored.
            f1 = frm1;
        }

        public CloseMinMaxBar()
        {
            InitializeComponent();

            // Setup that reads AppData.BdipCode and App.Language waits for Loaded, so it sees
            // their values when the control is shown, not when it is constructed.
            this.Loaded += CloseMinMaxBar_Loaded;

            //文字按钮菜单样式
            serverListBox.MouseEnter += new MouseEventHandler(ServerListBox_MouseEnter);
            // The enter and leave handlers cast e.Source to Grid, so each of these boxes has to be
            // a Grid or the cast throws.
            minImageBox.MouseEnter += new MouseEventHandler(MinImageBox_MouseEnter);
            maxImageBox.MouseEnter += new MouseEventHandler(MaxImageBox_MouseEnter);
            closeImageBox.MouseEnter += new MouseEventHandler(CloseImageBox_MouseEnter);

            serverListBox.MouseLeave += new MouseEventHandler(ServerListBox_MouseLeave);
            minImageBox.MouseLeave += new MouseEventHandler(MinImageBox_MouseLeave);
            maxImageBox.MouseLeave += new MouseEventHandler(MaxImageBox_MouseLeave);
            closeImageBox.MouseLeave += new MouseEventHandler(CloseImageBox_MouseLeave);

            // The server-list click is wired to the image, while the hover effects are wired to
            // the surrounding box.
            serverListImage.MouseLeftButtonDown += new MouseButtonEventHandler(ServerListImage_MouseLeftButtonDown);
            minImageBox.MouseLeftButtonDown += new MouseButtonEventHandler(MinImageBox_MouseLeftButtonDown);
            maxImageBox.MouseLeftButtonDown += new MouseButtonEventHandler(MaxImageBox_MouseLeftButtonDown);
            closeImageBox.MouseLeftButtonDown += new MouseButtonEventHandler(CloseImageBox_MouseLeftButtonDown);

            /**切换语言**/
            menuHeader.MouseEnter += new MouseEventHandler(MenuHeader_MouseEnter);
            // Each language item gets white text on enter and ResourceDefine.黑色 on leave, whatever
            // colour it had before.
            menuHeader.MouseLeave += new MouseEventHandler(MenuHeader_MouseLeave);
            hdChinese.MouseEnter += new MouseEventHandler(HdChinese_MouseEnter);
            hdChinese.MouseLeave += new MouseEventHandler(HdChinese_MouseLeave);
            hdEnglish.MouseEnter += new MouseEventHandler(HdEnglish_MouseEnter);
            hdEnglish.MouseLeave += new MouseEventHandler(HdEnglish_MouseLeave);
        }

        private void MenuHeader_MouseEnter(object sender, MouseEventArgs e)
        {
            menuHeader.Foreground = ResourceDefine.状态_白色;
        }

        private void MenuHeader_MouseLeave(object sender, MouseEventArgs e)
        {
            // The colour restored depends on AppData.PanelStatus; for any status other than
            // "modeltree" or "login", the white hover colour stays after the mouse leaves.
            if (AppData.PanelStatus.Equals("modeltree"))
            {
                menuHeader.Foreground = ResourceDefine.菜单文字_默认_灰色;
            }
            else if (AppData.PanelStatus.Equals("login"))
            {
                string bdipCode = AppData.BdipCode.ToString();
                // Uses the same BdipCode test and colour as CloseMinMaxBar_Loaded, so on the login
                // panel the header goes back to the colour it was given at load.
                if(bdipCode== "RenroRo" || bdipCode == "RenroRoAsia")
                {
                    menuHeader.Foreground = ( System.Windows.Media.Brush)new System.Windows.Media.BrushConverter().ConvertFromInvariantString("#47486f");
                }
                else
                {
                    menuHeader.Foreground = ResourceDefine.状态_白色;
                }
             

            }
        }

        private void HdEnglish_MouseEnter(object sender, MouseEventArgs e)
        {
            hdEnglish.Foreground = ResourceDefine.状态_白色;
        }

        private void HdEnglish_MouseLeave(object sender, MouseEventArgs e)
        {
            hdEnglish.Foreground = ResourceDefine.黑色;
        }

        private void HdChinese_MouseEnter(object sender, MouseEventArgs e)
        {
            hdChinese.Foreground = ResourceDefine.状态_白色;
        }

        private void HdChinese_MouseLeave(object sender, MouseEventArgs e)
        {
            hdChinese.Foreground = ResourceDefine.黑色;
        }

        //最小化操作
        void MinImageBox_MouseEnter(object sender, MouseEventArgs e)
        {
            Grid item = (Grid)e.Source;
            item.Opacity = 1;
            Console.WriteLine("模型面板：{0}", ZenlaVia.Core.Commons.ConstantDefine.PanelCode.model.ToString());
            // The comparison is by reference, so the grey hover background only appears while
            // minImage holds the same Topbar最小化 instance that changePanel assigns.
            if (minImage.Source == ResourceDefine.Topbar最小化)
                minImageBox.Background = (Brush)new BrushConverter().ConvertFromInvariantString("#e3e3e3");
        }

        // 恢复默认的背景色
        void MinImageBox_MouseLeave(object sender, MouseEventArgs e)
        {
            Grid item = (Grid)e.Source;
            item.Opacity = 0.8;
            // Undoes MinImageBox_MouseEnter under the same default-image condition: opacity goes
            // back to 0.8 and the lighter background returns.
            if (minImage.Source == ResourceDefine.Topbar最小化)
                minImageBox.Background = (Brush)new BrushConverter().ConvertFromInvariantString("#f5f5f5");
        }

        //最大化操作
        void MaxImageBox_MouseEnter(object sender, MouseEventArgs e)
        {
            Grid item = (Grid)e.Source;
            item.Opacity = 1;
            // Same rule as the minimize button: the hover background is applied only while the
            // default Topbar最大化 instance is shown.
            if (maxImage.Source == ResourceDefine.Topbar最大化)
                maxImageBox.Background = (Brush)new BrushConverter().ConvertFromInvariantString("#e3e3e3");


        }

        // 恢复默认的背景色
        void MaxImageBox_MouseLeave(object sender, MouseEventArgs e)
        {
            Grid item = (Grid)e.Source;
            item.Opacity = 0.8;
            if (maxImage.Source == ResourceDefine.Topbar最大化)
                maxImageBox.Background = (Brush)new BrushConverter().ConvertFromInvariantString("#f5f5f5");
        }

        //关闭操作
        void CloseImageBox_MouseEnter(object sender, MouseEventArgs e)
        {
            Grid item = (Grid)e.Source;
            item.Opacity = 1;
            // The close button swaps its image instead of its background. It switches to the hover
            // image only from the default one, and switches back only from the hover one, so any
            // other image is left alone.
            if (closeImage.Source == ResourceDefine.Topbar关闭)
                closeImage.Source = ResourceDefine.Topbar关闭hover;
        }

        void CloseImageBox_MouseLeave(object sender, MouseEventArgs e)
        {
            Grid item = (Grid)e.Source;
            item.Opacity = 0.8;
            if (closeImage.Source == ResourceDefine.Topbar关闭hover)
                closeImage.Source = ResourceDefine.Topbar关闭;
        }


        //选择服务器的操作
        void ServerListBox_MouseEnter(object sender, MouseEventArgs e)
        {
            // The server-list box only changes opacity; its background is not changed on hover.
            Grid item = (Grid)e.Source;
            item.Opacity = 1;
        }

        void ServerListBox_MouseLeave(object sender, MouseEventArgs e)
        {
            Grid item = (Grid)e.Source;
            item.Opacity = 0.8;
        }

        /// <summary>
        /// 单击关闭按钮
        /// </summary>
        public void ClickButtonClose()
        {
            // Lets code outside the control trigger the same close flow; sender is this control
            // and the event args are null, so close listeners must accept a null e.
            this.CloseImageBox_MouseLeftButtonDown(this, null);
        }

        private void CloseImageBox_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            //清空指令系统
            AppData.commandStr = "";

            // By this point commandStr has already been cleared, even if the user later answers
            // No. Without a BelongWindow nothing else happens.
            var parentWindow = this.BelongWindow;
            if (parentWindow != null)
            {
                // With AskBeforeClose set, a prompt is shown only for zh-CN, en-US, zh-HK or
                // ru-RU; for any other App.Language no dialog appears and the window stays open.
                if (parentWindow.AskBeforeClose)
                {
                    if (App.Language.Equals("zh-CN"))
                    {
                        if (MessageBox.Show(parentWindow, "确定要退出吗？", "退出", MessageBoxButton.YesNo, MessageBoxImage.Asterisk) == MessageBoxResult.Yes)
                        {
                            // The close event is raised before closing. If a handler is registered
                            // (HasOnClickMouse), closing is left to that handler; otherwise the
                            // window is closed here.
                            this.OnClickMouseInvoke("left_mouse_click_close", null, sender, e);
                            if (!HasOnClickMouse)
                                parentWindow.Close();
                        }
                    }
                    if (App.Language.Equals("en-US"))
                    {
                        if (MessageBox.Show(parentWindow, "Exit?", "Sign out", MessageBoxButton.YesNo, MessageBoxImage.Asterisk) == MessageBoxResult.Yes)
                        {
                            this.OnClickMouseInvoke("left_mouse_click_close", null, sender, e);
                            if (!HasOnClickMouse)
                                parentWindow.Close();
                        }
                    }
                    if (App.Language.Equals("zh-HK"))
                    {
                        if (MessageBox.Show(parentWindow, "確定要退出嗎？", "退出", MessageBoxButton.YesNo, MessageBoxImage.Asterisk) == MessageBoxResult.Yes)
                        {
                            this.OnClickMouseInvoke("left_mouse_click_close", null, sender, e);
                            if (!HasOnClickMouse)
                                parentWindow.Close();
                        }
                    }
                    if (App.Language.Equals("ru-RU"))
                    {
                        if (MessageBox.Show(parentWindow, "Вы уверены, что хотите уйти?", "выход", MessageBoxButton.YesNo, MessageBoxImage.Asterisk) == MessageBoxResult.Yes)
                        {
                            this.OnClickMouseInvoke("left_mouse_click_close", null, sender, e);
                            if (!HasOnClickMouse)
                                parentWindow.Close();
                        }
                    }
                }
                else
                {
                    // Without AskBeforeClose, the close is the same event-then-close sequence with
                    // no confirmation.
                    this.OnClickMouseInvoke("left_mouse_click_close", null, sender, e);
                    if (!HasOnClickMouse)
                        parentWindow.Close();
                }
            }
        }

        private void ServerListImage_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Only raises the event; showing a server list is left to whoever handles
            // "left_mouse_click_select_server".
            this.OnClickMouseInvoke("left_mouse_click_select_server", null, sender, e);
        }

        public void changePanel(ConstantDefine.PanelCode panelCode)
        {
            // Only PanelCode.model has an effect. It puts back the default image instances that
            // the hover handlers compare against, and clears the backgrounds a hover may have
            // left.
            if (panelCode.Equals(ConstantDefine.PanelCode.model))
            {
                minImage.Source = ResourceDefine.Topbar最小化;
                maxImage.Source = ResourceDefine.Topbar最大化;
                closeImage.Source = ResourceDefine.Topbar关闭;

                // maxImageBox's background is not cleared here, unlike the other three boxes.
                serverListBox.Background = null;
                minImageBox.Background = null;
                closeImageBox.Background = null;
            }
        }

        private void MaxImageBox_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // The event is raised before the window check, so listeners are told even when there
            // is no BelongWindow.
            this.OnClickMouseInvoke("left_mouse_click_max", null, sender, e);

            var parentWindow = this.BelongWindow;
            if (parentWindow != null)
            {
                // Resetting the images first keeps the maximize hover logic working after the
                // toggle.
                changePanel(ConstantDefine.PanelCode.model);
                // Toggles: a fullscreen window leaves fullscreen, and any other window enters it.
                if (WindowHelper.IsFullscreen(parentWindow))
                    WindowHelper.ExitFullscreen(parentWindow);
                else
                    WindowHelper.GoFullscreen(parentWindow);
            }
        }

        private void MinImageBox_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.OnClickMouseInvoke("left_mouse_click_min", null, sender, e);

            var parentWindow = this.BelongWindow;
            if (parentWindow != null)
            {
                // Forwards the original sender and mouse args to the window's own minimize
                // routine.
                parentWindow.MinWindow(sender, e);
            }
        }

        private void CloseMinMaxBar_Loaded(object sender, RoutedEventArgs e)
        {
            string bdipCode = AppData.BdipCode.ToString();
            // The language menu is shown only for the "RenroRo" and "RenroRoAsia" codes; for every
            // other code it is collapsed and its foreground is cleared.
            if (bdipCode == "RenroRo"|| bdipCode == "RenroRoAsia")
            {
                menuHeader.Visibility = Visibility.Visible;
                menuHeader.Foreground = (System.Windows.Media.Brush)new System.Windows.Media.BrushConverter().ConvertFromInvariantString("#47486f");
            }
            else
            {
                menuHeader.Visibility = Visibility.Collapsed;
                menuHeader.Foreground = null;
            }
            // Only en-US and zh-CN set a header label; other languages keep whatever header the
            // markup gives.
            if (App.Language.Equals("en-US"))
            {
                this.menuHeader.Header = "en";
            }
            if (App.Language.Equals("zh-CN"))
            {
                this.menuHeader.Header = "cn";
            }
            serverListImage.Source = ResourceDefine.图标_向下箭头_服务器列表;
            // Loads the default button images so that the reference comparisons in the hover
            // handlers can match.
            changePanel(ConstantDefine.PanelCode.model);
        }

        /// <summary>
        /// 状态
        /// </summary>
        public override string Status
        {
            get { return base.Status; }
            set
            {
                // Assigning the current status again does nothing, so visibility is only
                // recalculated when the status actually changes.
                if (base.Status != value)
                {
                    // The close button is never hidden by any status. "message" and "only_close"
                    // give the same layout. Minimize is toggled through minImage, while maximize
                    // is toggled through maxImageBox.
                    if ("message".Equals(value))
                    {
                        serverListBox.Visibility = Visibility.Collapsed;
                        minImage.Visibility = Visibility.Collapsed;
                        maxImageBox.Visibility = Visibility.Collapsed;
                    }
                    else if ("afterlogin".Equals(value))
                    {
                        // minImage's visibility is not touched here or in the default branch, so
                        // it keeps the previous status's setting: after "message" then
                        // "afterlogin", minimize stays collapsed.
                        serverListBox.Visibility = Visibility.Collapsed;
                        maxImageBox.Visibility = Visibility.Visible;
                    }
                    else if ("min_close".Equals(value))
                    {
                        serverListBox.Visibility = Visibility.Collapsed;
                        minImage.Visibility = Visibility.Visible;
                        maxImageBox.Visibility = Visibility.Collapsed;
                    }
                    else if ("only_close".Equals(value))
                    {
                        serverListBox.Visibility = Visibility.Collapsed;
                        minImage.Visibility = Visibility.Collapsed;
                        maxImageBox.Visibility = Visibility.Collapsed;
					}
                    else
                    {
                        serverListBox.Visibility = Visibility.Visible;
                        maxImageBox.Visibility = Visibility.Collapsed;
                    }
                    // The new value is stored only after the visibility changes, so the inequality
                    // check compares against the previous status.
                    base.Status = value;
                }
            }
        }

        /// <summary>
        /// 是否选中
        /// </summary>
        public override bool Selected
        {
            get { return base.Selected; }
            set
            {
                if (value)
                {
                    // Only Borders that are direct children of mainGrid are affected; deselecting
                    // uses Hidden, so they still take up layout space.
                    foreach (object item in mainGrid.Children)
                    {
                        if (item is System.Windows.Controls.Border)
                        {
                            (item as System.Windows.Controls.Border).Visibility = Visibility.Visible;
                        }
                    }
                }
                else
                {
                    foreach (object item in mainGrid.Children)
                    {
                        if (item is System.Windows.Controls.Border)
                        {
                            (item as System.Windows.Controls.Border).Visibility = Visibility.Hidden;
                        }
                    }
                }
                base.Selected = value;
            }
        }

        /// <summary>
        /// 菜单及按钮是否经过
        /// </summary>
        public bool Hover
        {
            get { return hover; }
            set
            {
                hover = value;

                // Recalculates the icon straight away, so hovering and selection share the same
                // icon selection.
                this.ChangeMenuImage(this.imageCode, this.selected, this.hover);
            }
        }

        public override string ImageCode
        {
            get
            {
                return imageCode;
            }

            set
            {
                // The icon is recalculated from this.imageCode after the base setter has run.
                base.ImageCode = value;
                this.ChangeMenuImage(this.imageCode, this.selected, this.hover);
            }
        }
        public void ChangeMenuImage(string imageCode, bool selected, bool hover)
        {
            // The hover variant is chosen when either selected or hover is true; for example
            // "model" with hover true gives 图标_菜单_模型hover. "userinfo" and "link_bdipcloud" use the
            // same image in both states, and an unknown code leaves StatusImage unchanged.
            switch (imageCode)
            {
                case "model":
                    this.StatusImage = selected || hover ? ResourceDefine.图标_菜单_模型hover : ResourceDefine.图标_菜单_模型;
                    break;
                case "about":
                    this.StatusImage = selected || hover ? ResourceDefine.图标_菜单_关于hover : ResourceDefine.图标_菜单_关于;
                    break;
                case "config":
                    this.StatusImage = selected || hover ? ResourceDefine.图标_菜单_配置hover : ResourceDefine.图标_菜单_配置;
                    break;
                case "userinfo":
                    this.StatusImage = selected || hover ? ResourceDefine.用户头像 : ResourceDefine.用户头像;
                    break;
                case "modelupload":
                    this.StatusImage = selected || hover ? ResourceDefine.图标_菜单_上传hover : ResourceDefine.图标_菜单_上传;
                    break;
                case "multimodel":
                    this.StatusImage = selected || hover ? ResourceDefine.图标_菜单_多模操作hover : ResourceDefine.图标_菜单_多模操作;
                    break;
                case "dwg":
                    this.StatusImage = selected || hover ? ResourceDefine.图标_菜单_DWGhover : ResourceDefine.图标_菜单_DWG;
                    break;
                case "logout":
                    this.StatusImage = selected || hover ? ResourceDefine.图标_注销hover : ResourceDefine.图标_注销;
                    break;
                case "link_bdipcloud":
                    this.StatusImage = selected || hover ? ResourceDefine.YD图标_进入平台 : ResourceDefine.YD图标_进入平台;
                    break;
                default:
                    break;
            }
        }

        
        private void MenuItem_Click(object sender, RoutedEventArgs e)
        {
            // Which language is chosen comes from the clicked item's Name. Only hdChinese and
            // hdEnglish also update the header label, so picking zh-HK or ru-RU leaves the
            // previous label in place.
            MenuItem mClicked = sender as MenuItem;
            if (mClicked.Name.Equals("hdChinese"))
            {
                App.Language = "zh-CN";
                this.menuHeader.Header = "cn";
            }
            if (mClicked.Name.Equals("hdEnglish"))
            {
                App.Language = "en-US";
                this.menuHeader.Header = "en";
            }
            if (mClicked.Name.Equals("hdTraditional"))
            {
                App.Language = "zh-HK";
            }
            if (mClicked.Name.Equals("hdRussian"))
            {
                App.Language = "ru-RU";
            }
            Console.WriteLine("获取到的语言===={0}======", App.Language);
            // The command carries the newly selected language code, and it is raised before
            // App.UpdateLanguage applies that language.
            LanguageService.Instance.OnClickMouseInvoke("command_change_lang", App.Language, sender, e);
            App.UpdateLanguage();
        }
    }
}
