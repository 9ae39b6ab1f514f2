/*
 * Gathers shared string, integer and enum constants used across the plug-in: separators, status
 * and menu codes, result codes, default local server settings, configuration and update file
 * names, and upload settings. None of it has behaviour. A value matters only where other code
 * compares against it or joins it into a path, URL or request field, so changing a value changes
 * what is written or matched elsewhere. Several constants share one value under different names,
 * and two enums number download states differently.
 */
namespace RenreVia.BimEngine.Navisworks.Constant
{
    public class ConstantDefine
    {
        #region 常用字符
        /// <summary>
        /// 常用分隔字符
        /// </summary>
        public const char SEP_0 = ',';
        /// <summary>
        /// 常用分隔字符
        /// </summary>
        public const string SEP_1 = ",";
        /// <summary>
        /// 常用分隔字符
        /// </summary>
        public const string SEP_2 = "_";
        /// <summary>
        /// 常用分隔字符
        /// </summary>
        public const string SEP_3 = "\\";
        #endregion

        #region 常量
        /// <summary>
        /// Success is "0" here, while the result codes further down use "200" for an OK response;
        /// the two are separate conventions.
        /// </summary>
        public const string SuccesseCode_Yes = "0";
        /// <summary>
        /// Yes and No are "1" and "2", not "1" and "0", so a "0" value matches neither.
        /// </summary>
        public const string Boolean_Yes = "1";
        public const string Boolean_No = "2";
        /// <summary>
        /// Matches the text that bool.ToString produces for true.
        /// </summary>
        public const string Boolean_True = "True";
       
        /// <summary>
        /// Day-of-week numbers run from 1 to 7 inclusive.
        /// </summary>
        public const int DAY_OF_WEEK_FROM = 1;
        public const int DAY_OF_WEEK_TO = 7;
        public const int USER_ID_BASE = 1000;
        #endregion

        public const int 安装目录字符串最大长度=16;

        public const string SESSION_ADMIN_USER_KEY = "SESSION_ADMIN_USER_KEY";

        public const string SESSION_KEY_MAIN = "__session_key_main__";

        
        #region 分隔符
        /// <summary>
        /// _
        /// </summary>
        public const string SPE_1 = "_";
        /// <summary>
        /// [
        /// </summary>
        public const string SPE_2 = "[";
        /// <summary>
        /// ]
        /// </summary>
        public const string SPE_3 = "]";
        /// <summary>
        /// -
        /// </summary>
        public const string SPE_4 = "-";
        #endregion

        #region 表单KEY
        /// <summary>
        /// 人员关键字头部
        /// </summary>
        public const string FORM_PERSION_KEY_PRE = "person[";
        /// <summary>
        /// 常用表单KEY头部
        /// </summary>
        public const string FORM_KEY_PRE = "_DTA_";
        #endregion

        #region 语言
        public const string SESSION_LOCAL_VALUE_zh = "zh";
        public const string SESSION_LOCAL_VALUE_en = "en";
        #endregion

        #region 常用文件扩展名、格式
        public const string FILE_EXT_XML = ".xml";
        #endregion

        #region 常用XML格式

        /// <summary>
        /// Same value as FILE_EXT_XML under a second name.
        /// </summary>
        public const string FILE_FORMAT_XML = ".xml";
        #endregion

        #region 返回处理结果
        #region 错误代码
        /// <summary>
        /// Only the OK code is numeric text, matching 请求成功 = 200 in the ResultCode enum below. The
        /// error codes are words, so they do not line up with the enum's numbers.
        /// </summary>
        public const string ResultCode_200_ok = "200";
        public const string ResultCode_error = "error";
        public const string ResultCode_net_error = "net error";
        public const string ResultMessage_net_error = "网络异常，请求失败";
        public const string ResultCode_requst_fail = "request fail";
        public const string ResultMessage_request_fail = "请求失败";
        #endregion
        #endregion


        #region 枚举
        /// <summary>
        /// Numeric result codes; casting 请求成功 to int gives 200, the same digits as
        /// ResultCode_200_ok.
        /// </summary>
        public enum ResultCode
        {
            请求成功 = 200,
            Error = 500,
            Net_Error = 999,
            request_fail = 777
        }
        #endregion



        /// <summary>
        /// A default local model folder and three local server ports; any of the ports can fill the
        /// placeholder in DefaultLocalServerUrl.
        /// </summary>
        public const string DefaultLocalModelPath = "wendang";
        public const int DefaultLocalServerPort = 8000;
        public const int DefaultLocalServerPort1 = 8019;
        public const int DefaultLocalServerPort2 = 8009;

        public const string DefaultLocalServerUrl = "http://localhost:#port#/filebim/";

        public const string TEMPL_PORT = "#port#";

        #region 配置文件相关

        /// <summary>
        /// Index plus the .conf suffix gives the file name Index.conf.
        /// </summary>
        public const string Bdip配置文件名_Index = "Index";
        public const string Bdip配置文件名_后缀名 = ".conf";
        

        public const string Bdip配置文件_导入_RenreViaConf = "RenreVia.conf";
        public const string Bdip用户配置文件名_后缀名 = ".user.conf";
        public const string Bdip配置文件名_ResultEntity_后缀名 = ".reslutentity";

        /// <summary>
        /// The backslash-wrapped directory names can be concatenated between a base path and a file
        /// name, e.g. base, then \Conf\, then Index.conf. The bare forms further down carry no
        /// separator and suit Path.Combine.
        /// </summary>
        public const string Bdip配置文件_目录_Conf = "\\Conf\\";
        public const string Bdip配置文件_目录_Temp = "\\Temp\\";
        public const string Bdip配置文件_目录_Tomcat = "\\Tomcat\\";
        public const string Bdip配置文件_目录_Nginx = "\\Nginx\\";

        public const string Bdip配置文件_目录_webapps = "webapps";

        public const string Bdip配置文件_目录_Conf2 = "Conf";
        public const string Bdip配置文件_目录_Temp2 = "Temp";
        public const string Bdip配置文件_目录_Tomcat2 = "Tomcat";
        public const string Bdip配置文件_目录_Nginx2 = "Nginx";

        public const string Bdip自动更新文件_目录_Update2 = "Update";
        public const string Bdip自动更新文件_目录_Update = "\\Update\\";
        public const string Bdip自动更新文件_文件_后缀名 = ".conf";
        public const string Bdip自动更新文件_文件名_服务端更新列表名 = "index.list";
        /// <summary>
        /// Same suffix text as Bdip配置文件名_ResultEntity_后缀名.
        /// </summary>
        public const string Bdip自动更新文件名_ResultEntity_后缀名 = ".reslutentity";

        
        ///安装目录下 名字
        public const string Bdip安装_安装目录_Install = "\\Install\\";
        ///安装文件名 名字 需要替换
        public const string Bdip安装_安装目录_运行环境文件 = "RenreVia.run.zip";

        ///安装目录下替换文件名
        public const string Bdip安装_安装目录_Tomcat_serverxml = "server.xml";
        ///安装目录下替换文件目录   在tomcat与原目录下的相对目录
        public const string Bdip安装_安装目录_Tomcat_serverXxml = "\\conf\\server.xml";

        ///安装文件名中 需要替换的标记 
        public const string Bdip安装_安装模板_Tomcat_webapps= "##webapps##";
        #endregion

        #region 系统缓存文件相关
        public const string Bdip系统缓存_后缀名 = ".cache";
        #endregion

        #region 编辑状态
        public const string 编辑状态_status_搜索 = "search";
        public const string 编辑状态_status_导入 = "import";
        public const string 编辑状态_status_显示 = "show";
        #endregion

        #region 开关状态
        public const string 开关状态_status_开 = "on";
        public const string 开关状态_status_关 = "off";
        #endregion

        #region 电源状态
        /// <summary>
        /// Same on and off values as the switch states above.
        /// </summary>
        public const string 电源状态_status_开 = "on";
        public const string 电源状态_status_关 = "off";
        #endregion

        #region 按键状态
        public const string 按键状态_status_普通 = "normal";
        public const string 按键状态_status_悬浮 = "hover";
        public const string 按键状态_status_点击 = "active";
        public const string 按键状态_status_未选中 = "unselected";
        public const string 按键状态_status_选中 = "selected";
        #endregion

        #region 菜单
        public const string 菜单_menu_项目 = "project";
        public const string 菜单_menu_关于 = "about";
        public const string 菜单_menu_模型 = "model";
        public const string 菜单_menu_配置 = "config";
        public const string 菜单_menu_用户信息 = "userinfo";
        public const string 菜单_menu_消息 = "message";


        public const string 处理状态_status_无 = "";
        public const string 处理状态_status_处理中 = "process";
        public const string 处理状态_status_处理成功 = "success";
        public const string 处理状态_status_处理失败 = "fail";
        #endregion

        #region 登录图标
        public const string 登录图标_status_平台 = "f1";
        public const string 登录图标_status_用户名 = "f2";
        public const string 登录图标_status_密码 = "f3";
        #endregion

        #region 模型上传状态

        public const string 模型上传类型_1_离线包上传 = "1";
        public const string 模型上传类型_11_离线包分块上传 = "11";
        #endregion

        #region 文件类型相关
        public const string 文件后缀_svf = ".svf";
        public const string 文件后缀_f2d = ".f2d";
        #endregion

        #region 常用后缀名
        public const string 文件后缀_zip = ".zip";
        #endregion

        #region 调用方
        /// <summary>
        /// Already in key=value form, ready to append to a query string.
        /// </summary>
        public const string 调用者_revit插件 = "callby=revit";
        #endregion

        #region 接口模式
        public const string 接口模式_1_默认 = "1";
        public const string 接口模式_2_云平台简约版 = "2";
        #endregion

        #region 常量
        /// <summary>
        /// 3145728 bytes is 3 × 1024 × 1024. A 10 MiB file (10485760 bytes) splits into four
        /// blocks: three of 3145728 bytes and one of 1048576.
        /// </summary>
        public const int FILE_UPLOAD_BLOCK_SIZE = 3145728;
        public const string FILE_TYPE_SOURCE = "1";
        public const string FILE_TYPE_MODEL = "0";
        #endregion


        #region enum
        /// <summary>
        /// Numbering here starts at 1 for waiting, with 0 for undefined. DownLoadStatex below uses
        /// 0 for not downloaded and 2 for success, so values from one enum must not be cast into
        /// the other.
        /// </summary>
        public enum DownloadState
        {
            /// <summary>
            /// 等待下载
            /// </summary>
            等待下载 = 1,
            /// <summary>
            /// 下载中
            /// </summary>
            下载中 = 2,
            /// <summary>
            /// 下载成功
            /// </summary>
            下载成功 = 3,
            下载失败 = 4,
            未定义 = 0,
            文件不存在 = 5,
            已删除 = 6
        }


        public enum ModelTreeNodeType
        {
            文件夹 = 0,
            模型文件 = 1,
            其他文件 = 2,
        }


        public enum ModelTreeEditKind
        {
            创建根目录 = 0,
            创建子目录 = 1,
            编辑目录 = 2,
        }

        /// <summary>
        /// Panel numbers run from 0 to 7, starting with the install panel.
        /// </summary>
        public enum PanelCode
        {
            安装面板 = 0,
            登录面板 = 1,
            项目面板 = 2,
            模型面板 = 3,
            配置面板 = 4,
            关于面板 = 5,
            我的面板 = 6,
            消息面板 = 7
        }

        public enum InstallState
        {
            未安装 = 0,
            安装中 = 1,
            安装成功 = 2,
            安装失败 = 3,
        }

        public enum InstallStep
        {
            初始安装 = 0,
            服务器连接添加 = 1,
            服务器连接切换 = 2,
            正常登录 = 3,
        }

        public enum DownLoadStatex
        {
            未下载 = 0,
            下载中 = 1,
            下载成功 = 2,
            下载失败 = 3
        }

        public enum ModelUploadType
        {
            模型新建 = 0,
            模型更新 = 1,
            资料更新 = 2,
        }

        public enum AutoUpdateMode
        {
            强制升级 = 0,
            询问用户 = 1,
        }

        public enum AutoUpdateKind
        {
            主程序 = 0,
            服务器连接配置 = 1,
        }

        /// <summary>
        /// Cast to int, these give the upload mode numbers, e.g. Naviswork is 4 and Revit is 5; the
        /// upload-task requests send such an int through ToString.
        /// </summary>
        public enum UploadMode
        {
            默认模型轻量化 = 0,
            模型对比 = 1,
            模型合并 = 2,
            DWG模型轻量化 = 3,
            Naviswork = 4,
            Revit = 5
        }
#endregion
    }
}
