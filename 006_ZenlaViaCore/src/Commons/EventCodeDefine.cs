/*
 * Defines the string codes used as event and command names: mouse clicks and menu selection,
 * background upload callbacks, third-party login success, tray and command messages, update
 * notice, and the stage events of merging, comparing, converting, extracting and moving models.
 * Each staged group has a prefix constant, and every event in that group starts with that text, so
 * a StartsWith check on 多模操作_前缀 ("multi_model_") matches both merge and diff events. The prefixes
 * are separate literals, not joined into the event strings, so a renamed prefix would no longer
 * match its events.
 */
namespace ZenlaVia.Core.Commons
{
    //事件通知定义
    public class EventCodeDefine
    {
        #region ==========鼠标左键点击定义类型=======================
        /// <summary>区域：可关闭的按钮
        /// 
        /// </summary>
        public const string 鼠标左键_点击_关闭 = "left_mouse_click_close";

        /// <summary>区域：选择服务器切换
        /// 
        /// </summary>
        public const string 鼠标左键_点击_选择服务器 = "left_mouse_click_select_server";

        /// <summary>区域：可最小化的按钮
        /// 
        /// </summary>
        public const string 鼠标左键_点击_最小化 = "left_mouse_click_min";

        /// <summary>区域：可最大化的按钮
        /// 
        /// </summary>
        public const string 鼠标左键_点击_最大化 = "left_mouse_click_max";

        /// <summary>区域：可进行状态开关转换的按钮
        /// 
        /// </summary>
        public const string 鼠标左键_点击_切换 = "left_mouse_click_switch";

        /// <summary>菜单：选中
        /// 
        /// </summary>
        public const string 菜单_点击_选中 = "menu_click_selected";

        /// <summary>菜单：注销
        /// 
        /// </summary>
        public const string 鼠标左键_点击_注销 = "left_mouse_click_logout";

        /// <summary>菜单：进入平台
        /// 
        /// </summary>
        public const string 鼠标左键_点击_进入平台 = "left_mouse_click_link_bdipcloud";

        /// <summary>元素：点击选中
        /// 
        /// </summary>
        public const string 元素_点击_选中 = "item_click_selected";
        #endregion

        #region ==========后台服务回调定义类型=======================
        //后台服务回调 开始上传
        public const string 后台服务_回调_开始上传 = "back_service_callback_upload_start";

        //后台服务回调 上传中
        public const string 后台服务_回调_上传中 = "back_service_callback_upload_ing";

        //后台服务回调 上传成功
        public const string 后台服务_回调_上传成功 = "back_service_callback_upload_suceess";
        #endregion


        #region ==========第三方登录==================================
        //第三登录 红瓦 登录成功
        public const string 第三登录_红瓦_登录成功 = "thirdlogin_hongwa_success";
        #endregion


        #region ==========多模操作==================================
        //多模操作：主事件前缀
        public const string 多模操作_前缀 = "multi_model_";

        //合模 开始
        public const string 多模操作_合模_开始 = "multi_model_merge_start";

        //合模 进行中
        public const string 多模操作_合模_进行中 = "multi_model_merge_doing";

        //合模 成功
        public const string 多模操作_合模_成功 = "multi_model_merge_success";

        //合模 失败
        public const string 多模操作_合模_失败 = "multi_model_merge_fail";

        //对比 开始
        public const string 多模操作_对比_开始 = "multi_model_diff_start";

        //对比 进行中
        public const string 多模操作_对比_进行中 = "multi_model_diff_doing";

        //对比 成功
        public const string 多模操作_对比_成功 = "multi_model_diff_success";

        //对比 失败
        public const string 多模操作_对比_失败 = "multi_model_diff_fail";
        #endregion

        #region ==========模型转化dwg==================================
        //模型转化dwg：主事件前缀
        public const string 模型转化_dwg_前缀 = "trans_model_dwg_";

        //模型转化dwg：开始
        public const string 模型转化_dwg_开始 = "trans_model_dwg_start";

        //模型转化dwg：进行中
        public const string 模型转化_dwg_进行中 = "trans_model_dwg_doing";

        //模型转化dwg：成功
        public const string 模型转化_dwg_成功 = "trans_model_dwg_success";

        //模型转化dwg：完成
        public const string 模型转化_dwg_完成 = "trans_model_dwg_finish";

        //模型转化dwg：失败
        public const string 模型转化_dwg_失败 = "trans_model_dwg_fail";
        #endregion
        #region 拆模 
        //模型转化拆模：主事件前缀
        public const string 模型转化_拆模_前缀 = "extract_model_";
        #endregion

        #region 系统托盘事件==================================
        //后台服务状态 运行
        public const string 后台服务_状态_运行 = "back_service_status_on";

        //后台服务状态 停止
        public const string 后台服务_状态_停止 = "back_service_status_off";

        /// <summary>前台应用与后台服务之间指令 置顶
        /// 
        /// </summary>
        public const string 指令_置顶 = "command_popup";
        /// <summary>前台应用与后台服务之间指令 退出
        /// 
        /// </summary>
        public const string 指令_退出 = "command_exit";
        /// <summary>前台应用与后台服务之间指令 取消
        /// 
        /// </summary>
        public const string 指令_取消 = "command_cancel";
        /// <summary>前台应用与后台服务之间指令：切换语言
        /// 
        /// </summary>
        public const string 指令_切换语言 = "command_change_lang";

        //自动更新 发现新版本
        public const string 自动更新_发现新版本 = "update_new_version";

        /// <summary>前台应用与后台服务之间指令：一键登录
        /// 
        /// </summary>
        public const string 指令_一键登录 = "command_popup_login";

        //统计开始
        public const string 统计_开始 = "tongji_start";
        //统计停止
        public const string 统计_停止 = "tongji_stop";
        #endregion


        //拆模 界面显示
        public const string 拆模_界面显示 = "extract_model_window_show";
        //拆模 界面缩小
        public const string 拆模_界面缩小 = "extract_model_window_min";
        //拆模 初始化打开
        public const string 拆模_初始化打开 = "extract_model_init_open";
        //拆模 初始化启动
        public const string 拆模_初始化启动 = "extract_model_init_start";
        //拆模 开始
        public const string 拆模_开始 = "extract_model_start";
        //拆模 进行中
        public const string 拆模_进行中 = "extract_model_doing";
        //拆模 成功
        public const string 拆模_成功 = "extract_model_success";
        //拆模 完成
        public const string 拆模_完成 = "extract_model_finish";
        //拆模 失败
        public const string 拆模_失败 = "extract_model_fail";
        //拆模 确定
        public const string 拆模_确定 = "extract_model_submit";

        #region ==========迁移模型==================================
        //迁移模型：主事件前缀
        public const string 迁移模型_前缀 = "move_model_";

        //迁移模型：开始
        public const string 迁移模型_开始 = "move_model_start";

        //迁移模型：进行中
        public const string 迁移模型_进行中 = "move_model_doing";

        /// <summary>
        /// Extra stage declared between 进行中 and 成功; it keeps the "move_model_" start, so a prefix
        /// match on 迁移模型_前缀 includes it, but it ends in "deleting" where the in-progress stages of
        /// every other group end in "doing", so a check on that ending alone would miss it. The
        /// move group is the only one in this class with such a stage.
        /// </summary>
        public const string 迁移模型_删除原文件中 = "move_model_deleting";//删除剪切的原文件


        //迁移模型：成功
        public const string 迁移模型_成功 = "move_model_success";

        //迁移模型：完成
        public const string 迁移模型_完成 = "move_model_finish";

        //迁移模型：失败
        public const string 迁移模型_失败 = "move_model_fail";

        //迁移模型：确定
        public const string 迁移模型_确定 = "move_model_submit";
        #endregion
    }
}
