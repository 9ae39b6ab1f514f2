/*
 * Holds installer display names, a vendor link and protocol key names as public static string
 * fields, not const, so any code may reassign them at run time and later readers see the changed
 * text.
 */
namespace ZenlaVia.Core.Commons
{
    //安装信息定义
    public class InstallInfoDefine
    {
        /// <summary>
        /// An instance gives no access to these fields: C# reads static members only through the
        /// class name.
        /// </summary>
        public InstallInfoDefine()
        {
        }

        ///包含环境构筑、程序发布、版本控制和BDIP专业版三个子项
        //开始菜单与卸载中列出的公司名称
        public static string CompanyName = "演示厂商";

        //开始菜单ITSWeb超链接
        public static string CompanyUrl = "http://www.vendor.example";
        //快捷方式名称（开始菜单和桌面）当只选择基本包时被使用
        //开始菜单超链接名称ITSWeb主菜单中的子菜单1
        public static string lnkNameOne = "BDIP建筑数据集成平台";
        //开始菜单选单名称ITSWeb主菜单中的子菜单1
        public static string menuNameOne = "BDIP本地化组件";

        //快捷方式名称（开始菜单和桌面）当基本包+正版客户端软件包时被使用
        //开始菜单超链接名称ITSWeb主菜单中的子菜单2
        public static string lnkNameTwo = "BDIP建筑数据集成平台";

        //开始菜单选单名称ITSWeb主菜单中的子菜单2
        public static string menuNameTwo = "BDIP本地化组件";

        //自定义协议 子项 RenreVia
        public static string 自定义协议_子项_RenreVia = "RenreVia";

        //协议_属性 RenreVia
        public static string 自定义协议_属性_RenreVia = "RenreVia";
        //协议_属性 RenreVia
        public static string 自定义协议_URLProtocol_RenreVia = "RenreVia";

        //安装程序版本 一代版本
        public static string 安装程序版本_一代 = "";
        //安装程序版本 二代版本
        public static string 安装程序版本_二代 = "2";
    }
}
