/*
 * Holds the application's shared look as static fields: solid colour brushes built from fixed RGB
 * values, and bitmaps loaded once from image files under an assets folder. All fields are
 * initialized together the first time any member of ResourceDefine is touched. Every image goes
 * through ImageUtil.GetBitmapImage with absoluteUri true, so each path is resolved against
 * Environment.CurrentDirectory as it stands at that moment. If building an image throws,
 * GetBitmapImage catches it and that field is left null. The fields are public, static and not
 * readonly, so any code can replace an entry for every later reader.
 */
using RenreVia.Utils;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace RenreVia.UI
{
    #region Brush
    // 负责管理 资源定义文件
    public class ResourceDefine
    {

        #region 颜色
        //主背景色
        public static Brush 主背景色 = new SolidColorBrush(Color.FromRgb(249, 249, 249));
        //侧边背景色
        public static Brush 侧边背景色 = new SolidColorBrush(Color.FromRgb(78, 78, 78));
        //灰边框色
        public static Brush 灰边框色 = new SolidColorBrush(Color.FromRgb(204, 204, 204));
        //灰底色
        public static Brush 灰底色 = new SolidColorBrush(Color.FromRgb(240, 240, 240));
        //淡蓝色
        public static Brush 淡蓝色 = new SolidColorBrush(Color.FromRgb(53, 130, 248));
        //蓝色
        public static Brush 蓝色 = new SolidColorBrush(Color.FromRgb(0, 157, 225));

        /// <summary>
        /// The brushes are separate SolidColorBrush instances that are not frozen, so they belong
        /// to the thread that first touches ResourceDefine. Changing Color on one of them changes
        /// every control painted with it.
        /// </summary>
        public static Brush 状态_白色 = new SolidColorBrush(Color.FromRgb(255, 255, 255));
        /// <summary>
        /// 状态_红色 is pure red. 状态_红色X, at (255,71,71), is a lighter red held as a brush of its own,
        /// not a variant of this one.
        /// </summary>
        public static Brush 状态_红色 = new SolidColorBrush(Color.FromRgb(255, 0, 0));
        public static Brush 状态_绿色 = new SolidColorBrush(Color.FromRgb(0, 255, 0));
        public static Brush 状态_红色X = new SolidColorBrush(Color.FromRgb(255, 71, 71));
        /// <summary>
        /// 状态_淡黑色 and 灰色2 share the value (102,102,102) but are two objects, so a change made to
        /// one does not reach the other.
        /// </summary>
        public static Brush 状态_淡黑色 = new SolidColorBrush(Color.FromRgb(102, 102, 102));
        public static Brush 状态_进度黑色 = new SolidColorBrush(Color.FromRgb(53, 61, 71));
        /// <summary>
        /// 黑色 is pure black, while 黑色2 at (51,51,51) and 状态_进度黑色 at (53,61,71) are dark greys
        /// distinct from it.
        /// </summary>
        public static Brush 黑色 = new SolidColorBrush(Color.FromRgb(0, 0, 0));
        /// <summary>
        /// 灰色 repeats the (204,204,204) of 灰边框色 as a distinct instance.
        /// </summary>
        public static Brush 灰色 = new SolidColorBrush(Color.FromRgb(204, 204, 204));
        public static Brush 黑色2 = new SolidColorBrush(Color.FromRgb(51, 51, 51));
        public static Brush 灰色2 = new SolidColorBrush(Color.FromRgb(102, 102, 102));
        /// <summary>
        /// 注册蓝色 at (5,5,255) is a near pure blue, unlike 淡蓝色 at (53,130,248) and 蓝色 at (0,157,225).
        /// </summary>
        public static Brush 注册蓝色 = new SolidColorBrush(Color.FromRgb(5, 5, 255));
        /// <summary>
        /// 菜单文字_选中_白色 is white, another instance with the same value as 状态_白色. 菜单文字_默认_灰色 is a mid
        /// grey at (140,140,140).
        /// </summary>
        public static Brush 菜单文字_选中_白色 = new SolidColorBrush(Color.FromRgb(255, 255, 255));
        public static Brush 菜单文字_默认_灰色 = new SolidColorBrush(Color.FromRgb(140, 140, 140));



        #endregion

        #region 图片
        //关闭按钮
        public static BitmapImage 关闭 = ImageUtil.GetBitmapImage("assets/close_nor.png", true);
        //最小化按钮
        public static BitmapImage 最小化 = ImageUtil.GetBitmapImage("assets/mini_nor.png", true);
        //背景图
        public static BitmapImage 背景图 = ImageUtil.GetBitmapImage("assets/bg.png", true);
        //登录Logo
        public static BitmapImage 登录Logo = ImageUtil.GetBitmapImage("assets/icon/logo3.png", true);

        /// <summary>
        /// The D登录 images are read from assets/login. D登录id and D登录password load the same files as
        /// M账号 and M密码 further down, giving two separate BitmapImage objects per file.
        /// </summary>
        public static BitmapImage D登录Logo = ImageUtil.GetBitmapImage("assets/login/login-logo.png", true);
        public static BitmapImage D登录id = ImageUtil.GetBitmapImage("assets/login/id.png", true);
        public static BitmapImage D登录password = ImageUtil.GetBitmapImage("assets/login/password.png", true);
        public static BitmapImage D登录平台 = ImageUtil.GetBitmapImage("assets/login/terrace.png", true);
        public static BitmapImage D登录导入 = ImageUtil.GetBitmapImage("assets/login/import.png", true);
        public static BitmapImage D登录下拉 = ImageUtil.GetBitmapImage("assets/login/xiala.png", true);






        /// <summary>
        /// DD登录LogoBg and DD登录Logo come from assets/icon, while DD顶部bannerLogo is one of several
        /// images read from assets/icon1.
        /// </summary>
        public static BitmapImage DD登录LogoBg = ImageUtil.GetBitmapImage("assets/icon/login_bg.png", true);
        public static BitmapImage DD登录Logo = ImageUtil.GetBitmapImage("assets/icon/login_logo.png", true);
        public static BitmapImage DD顶部bannerLogo = ImageUtil.GetBitmapImage("assets/icon1/xiangmlogo.png", true);

        /// <summary>
        /// M最小化, M最大化 and M关闭 use assets/icon, whereas the Topbar set of the same three buttons
        /// below uses assets/login, so the two sets can carry different artwork.
        /// </summary>
        public static BitmapImage M最小化 = ImageUtil.GetBitmapImage("assets/icon/hide.png", true);
        public static BitmapImage M最大化 = ImageUtil.GetBitmapImage("assets/icon/maximize.png", true);
        public static BitmapImage M关闭 = ImageUtil.GetBitmapImage("assets/icon/close.png", true);

        public static BitmapImage M关闭hover = ImageUtil.GetBitmapImage("assets/icon/close_hover.png", true);

        /// <summary>
        /// Each language icon comes as a normal and hover pair from assets/img, one pair for each
        /// of the three languages.
        /// </summary>
        public static BitmapImage M简体中文 = ImageUtil.GetBitmapImage("assets/img/cn.png", true);
        public static BitmapImage M简体中文hover = ImageUtil.GetBitmapImage("assets/img/cn_hover.png", true);
        public static BitmapImage M英文 = ImageUtil.GetBitmapImage("assets/img/en.png", true);
        public static BitmapImage M英文hover = ImageUtil.GetBitmapImage("assets/img/en_hover.png", true);
        public static BitmapImage M俄文 = ImageUtil.GetBitmapImage("assets/img/ru.png", true);
        public static BitmapImage M俄文hover = ImageUtil.GetBitmapImage("assets/img/ru_hover.png", true);

        public static BitmapImage M账号 = ImageUtil.GetBitmapImage("assets/login/id.png", true);
        public static BitmapImage M密码 = ImageUtil.GetBitmapImage("assets/login/password.png", true);
        /// <summary>
        /// Of the Topbar buttons, only Topbar关闭 has a hover image.
        /// </summary>
        public static BitmapImage Topbar最小化 = ImageUtil.GetBitmapImage("assets/login/min.png", true);
        public static BitmapImage Topbar最大化 = ImageUtil.GetBitmapImage("assets/login/max.png", true);
        public static BitmapImage Topbar关闭 = ImageUtil.GetBitmapImage("assets/login/close.png", true);
        public static BitmapImage Topbar关闭hover = ImageUtil.GetBitmapImage("assets/login/close_hover.png", true);





        public static BitmapImage Logo = ImageUtil.GetBitmapImage("assets/icon/logo.ico", true);

        public static BitmapImage 公司信息 = ImageUtil.GetBitmapImage("assets/site.png", true);

        //用户头像
        public static BitmapImage 用户头像 = ImageUtil.GetBitmapImage("assets/icon/user.png", true);
        /// <summary>
        /// 用户小头像 is loaded from its own file, user_m.png, and is not derived from 用户头像.
        /// </summary>
        public static BitmapImage 用户小头像 = ImageUtil.GetBitmapImage("assets/icon/user_m.png", true);

        //模型应用界面->图标
        public static BitmapImage 图标_菜单_项目 = ImageUtil.GetBitmapImage("assets/icon/project.png", true);
        /// <summary>
        /// Eleven menu icons are defined, and eight have a hover counterpart in the group below.
        /// 项目, 用户信息 and 消息 have none.
        /// </summary>
        public static BitmapImage 图标_菜单_关于 = ImageUtil.GetBitmapImage("assets/icon/about.png", true);
        public static BitmapImage 图标_菜单_配置 = ImageUtil.GetBitmapImage("assets/icon/configuration.png", true);
        public static BitmapImage 图标_菜单_模型 = ImageUtil.GetBitmapImage("assets/icon/model.png", true);
        public static BitmapImage 图标_菜单_用户信息 = ImageUtil.GetBitmapImage("assets/icon/userinfo.png", true);
        public static BitmapImage 图标_菜单_消息 = ImageUtil.GetBitmapImage("assets/icon/message.png", true);
        public static BitmapImage 图标_菜单_上传 = ImageUtil.GetBitmapImage("assets/icon/upload.png", true);
        public static BitmapImage 图标_菜单_DWG = ImageUtil.GetBitmapImage("assets/icon/dwg.png", true);
        public static BitmapImage 图标_菜单_拆模 = ImageUtil.GetBitmapImage("assets/icon/extract_model.png", true);
        public static BitmapImage 图标_菜单_多模操作 = ImageUtil.GetBitmapImage("assets/icon/multimode.png", true);
        public static BitmapImage 图标_菜单_关于_版本更新 = ImageUtil.GetBitmapImage("assets/icon/about_version.png", true);


        //模型应用界面->鼠标状态
        public static BitmapImage 图标_菜单_关于hover = ImageUtil.GetBitmapImage("assets/icon/about_hover.png", true);
        /// <summary>
        /// Each hover file name is the normal icon's file name with _hover appended, all in
        /// assets/icon.
        /// </summary>
        public static BitmapImage 图标_菜单_配置hover = ImageUtil.GetBitmapImage("assets/icon/configuration_hover.png", true);
        public static BitmapImage 图标_菜单_模型hover = ImageUtil.GetBitmapImage("assets/icon/model_hover.png", true);
        public static BitmapImage 图标_菜单_上传hover = ImageUtil.GetBitmapImage("assets/icon/upload_hover.png", true);
        public static BitmapImage 图标_菜单_DWGhover = ImageUtil.GetBitmapImage("assets/icon/dwg_hover.png", true);
        public static BitmapImage 图标_菜单_拆模hover = ImageUtil.GetBitmapImage("assets/icon/extract_model_hover.png", true);
        public static BitmapImage 图标_菜单_多模操作hover = ImageUtil.GetBitmapImage("assets/icon/multimode_hover.png", true);
        public static BitmapImage 图标_菜单_关于_版本更新hover = ImageUtil.GetBitmapImage("assets/icon/about_version_hover.png", true);





        //下载界面
        public static BitmapImage 图标_下载_开始 = ImageUtil.GetBitmapImage("assets/icon/down_play.png", true);
        /// <summary>
        /// The older download controls 开始, 暂停 and 删除 have no hover images. The newer set from
        /// assets/icon1 further down pairs each control with one.
        /// </summary>
        public static BitmapImage 图标_下载_暂停 = ImageUtil.GetBitmapImage("assets/icon/down_pause.png", true);
        public static BitmapImage 图标_下载_删除 = ImageUtil.GetBitmapImage("assets/icon/down_delete.png", true);

        /// <summary>
        /// 背景图_左边菜单 and both server list backgrounds come from assets/icon1, as does the server
        /// list down arrow after the error icon.
        /// </summary>
        public static BitmapImage 背景图_左边菜单 = ImageUtil.GetBitmapImage("assets/icon1/left_bg.png", true);
        public static BitmapImage 背景图_服务器列表单 = ImageUtil.GetBitmapImage("assets/icon1/peizhibg.png", true);
        public static BitmapImage 背景图_服务器列表单2 = ImageUtil.GetBitmapImage("assets/icon1/peizhibg2.png", true);
        public static BitmapImage 图标_错误 = ImageUtil.GetBitmapImage("assets/icon/error.png", true);
        public static BitmapImage 图标_向下箭头_服务器列表 = ImageUtil.GetBitmapImage("assets/icon1/downarraw.png", true);
        /// <summary>
        /// The next three icons each pair a normal image with a hover twin whose file name ends in
        /// hover without an underscore, such as qqhover.png.
        /// </summary>
        public static BitmapImage 图标_QQ = ImageUtil.GetBitmapImage("assets/icon/qq.png", true);
        public static BitmapImage 图标_QQ_hover = ImageUtil.GetBitmapImage("assets/icon/qqhover.png", true);
        public static BitmapImage 图标_微信 = ImageUtil.GetBitmapImage("assets/icon/weixin.png", true);
        public static BitmapImage 图标_微信_hover = ImageUtil.GetBitmapImage("assets/icon/weixinhover.png", true);
        public static BitmapImage 图标_红瓦 = ImageUtil.GetBitmapImage("assets/icon/hw.png", true);
        public static BitmapImage 图标_红瓦_hover = ImageUtil.GetBitmapImage("assets/icon/hwhover.png", true);
        /// <summary>
        /// 图标_清除 goes back to the underscore form, clean_hover.png.
        /// </summary>
        public static BitmapImage 图标_清除 = ImageUtil.GetBitmapImage("assets/icon/clean.png", true);
        public static BitmapImage 图标_清除_hover = ImageUtil.GetBitmapImage("assets/icon/clean_hover.png", true);
        public static BitmapImage 图标_Logo_小 = ImageUtil.GetBitmapImage("assets/icon/logosmall.png", true);
        public static BitmapImage 图标_成功_ok = ImageUtil.GetBitmapImage("assets/icon/ok.png", true);


        /// <summary>
        /// The newer download controls 取消, 开始新 and 暂停新 are normal and _hover pairs from
        /// assets/icon1. Their play_start and play_pause files are separate from the older
        /// down_play and down_pause.
        /// </summary>
        public static BitmapImage 图标_下载_取消 = ImageUtil.GetBitmapImage("assets/icon1/cancel.png", true);
        public static BitmapImage 图标_下载_取消hover = ImageUtil.GetBitmapImage("assets/icon1/cancel_hover.png", true);
        public static BitmapImage 图标_下载_开始新 = ImageUtil.GetBitmapImage("assets/icon1/play_start.png", true);
        public static BitmapImage 图标_下载_开始新hover = ImageUtil.GetBitmapImage("assets/icon1/play_start_hover.png", true);
        public static BitmapImage 图标_下载_暂停新 = ImageUtil.GetBitmapImage("assets/icon1/play_pause.png", true);
        public static BitmapImage 图标_下载_暂停新hover = ImageUtil.GetBitmapImage("assets/icon1/play_pause_hover.png", true);

        /// <summary>
        /// 图标_注销 is also read from assets/icon1, while 图标_进入平台 and its hover twin return to
        /// assets/icon.
        /// </summary>
        public static BitmapImage 图标_注销 = ImageUtil.GetBitmapImage("assets/icon1/exit.png", true);
        public static BitmapImage 图标_注销hover = ImageUtil.GetBitmapImage("assets/icon1/exit_hover.png", true);
        public static BitmapImage 图标_进入平台 = ImageUtil.GetBitmapImage("assets/icon/link_cloudbdip.png", true);
        public static BitmapImage 图标_进入平台_hover = ImageUtil.GetBitmapImage("assets/icon/link_cloudbdip_hover.png", true);



        /// <summary>
        /// The two light icons differ only by the r or g suffix of their file names.
        /// </summary>
        public static BitmapImage 图标_灯_红 = ImageUtil.GetBitmapImage("assets/icon/light_r.png", true);
        public static BitmapImage 图标_灯_绿 = ImageUtil.GetBitmapImage("assets/icon/light_g.png", true);





        /// <summary>
        /// The same base-and-_hover pairing covers five actions from assets/img: 下载, 暂停, 优先下载, 删除
        /// and 全局搜索.
        /// </summary>
        public static BitmapImage 下载 = ImageUtil.GetBitmapImage("assets/img/download.png", true);
        public static BitmapImage 下载hover = ImageUtil.GetBitmapImage("assets/img/download_hover.png", true);
        public static BitmapImage 暂停 = ImageUtil.GetBitmapImage("assets/img/suspend.png", true);
        public static BitmapImage 暂停hover = ImageUtil.GetBitmapImage("assets/img/suspend_hover.png", true);
        public static BitmapImage 优先下载 = ImageUtil.GetBitmapImage("assets/img/firstdown.png", true);
        public static BitmapImage 优先下载hover = ImageUtil.GetBitmapImage("assets/img/firstdown_hover.png", true);
        public static BitmapImage 删除 = ImageUtil.GetBitmapImage("assets/img/delete.png", true);
        public static BitmapImage 删除hover = ImageUtil.GetBitmapImage("assets/img/delete_hover.png", true);
        public static BitmapImage 全局搜索 = ImageUtil.GetBitmapImage("assets/img/search.png", true);
        public static BitmapImage 全局搜索hover = ImageUtil.GetBitmapImage("assets/img/search_hover.png", true);


        /// <summary>
        /// The multi-model images come as enable and unenable files rather than normal and hover,
        /// one pair for 加入模型 and one for 设置.
        /// </summary>
        public static BitmapImage 多模_加入模型_可用 = ImageUtil.GetBitmapImage("assets/img/model_imp_enable.png", true);
        public static BitmapImage 多模_加入模型_不可用 = ImageUtil.GetBitmapImage("assets/img/model_imp_unenable.png", true);
        public static BitmapImage 多模_设置_可用 = ImageUtil.GetBitmapImage("assets/img/model_set_enable.png", true);
        public static BitmapImage 多模_设置_不可用 = ImageUtil.GetBitmapImage("assets/img/model_set_unenable.png", true);





        #region HK图片
        public static BitmapImage HK图标_背景 = ImageUtil.GetBitmapImage("assets/hk/HK_bg.png", true);
        /// <summary>
        /// HK图标_进入平台 and HK图标_进入平台_hover both load HKLogo.png, so both states show the same
        /// picture.
        /// </summary>
        public static BitmapImage HK图标_进入平台 = ImageUtil.GetBitmapImage("assets/hk/HKLogo.png", true);
        public static BitmapImage HK图标_进入平台_hover = ImageUtil.GetBitmapImage("assets/hk/HKLogo.png", true);
        public static BitmapImage HK图标_Toolbar = ImageUtil.GetBitmapImage("assets/hk/HK_toolbar.png", true);
        /// <summary>
        /// The HK group has its own window button trio and its own copy of the server list down
        /// arrow, all from assets/hk.
        /// </summary>
        public static BitmapImage HK最小化 = ImageUtil.GetBitmapImage("assets/hk/hk_min.png", true);
        public static BitmapImage HK最大化 = ImageUtil.GetBitmapImage("assets/hk/hk_max.png", true);
        public static BitmapImage HK关闭 = ImageUtil.GetBitmapImage("assets/hk/hk_close.png", true);
        public static BitmapImage HK图标_向下箭头_服务器列表 = ImageUtil.GetBitmapImage("assets/hk/hk_downarraw.png", true);
        #endregion
        /// <summary>
        /// 上传失败_感叹号 and 红色感叹号 load the same failmask.jpg as two objects. It is the only JPEG among
        /// these files.
        /// </summary>
        public static BitmapImage 上传失败_感叹号 = ImageUtil.GetBitmapImage("assets/icon/failmask.jpg", true);
        public static BitmapImage 上传失败_文件夹 = ImageUtil.GetBitmapImage("assets/icon/folder.png", true);
        /// <summary>
        /// The radio pair does not follow the usual hover naming. The checked 选中单选框 loads
        /// radio_hover.png and the unchecked 取消单选框 loads radio.png.
        /// </summary>
        public static BitmapImage 选中单选框 = ImageUtil.GetBitmapImage("assets/icon/radio_hover.png", true);
        public static BitmapImage 取消单选框 = ImageUtil.GetBitmapImage("assets/icon/radio.png", true);
        public static BitmapImage 红色感叹号 = ImageUtil.GetBitmapImage("assets/icon/failmask.jpg", true);

        /// <summary>
        /// 转换关闭 reuses assets/icon/close_hover.png, the same file as M关闭hover, as a separate
        /// object.
        /// </summary>
        public static BitmapImage 转换关闭 = ImageUtil.GetBitmapImage("assets/icon/close_hover.png", true);

        #region YD新图片
        /// <summary>
        /// The YD images are read from assets/cydetec, a folder no other field in this class uses.
        /// </summary>
        public static BitmapImage YD图标_背景 = ImageUtil.GetBitmapImage("assets/cydetec/loginbg.png", true);
        public static BitmapImage YD图标_进入平台 = ImageUtil.GetBitmapImage("assets/cydetec/ydlogo.png", true);
        #endregion

        #endregion
    }
    #endregion
}
