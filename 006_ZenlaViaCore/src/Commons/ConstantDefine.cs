/*
 * Collects the program's fixed values in one class: window size pairs, separator characters,
 * status and menu code strings, file and folder names, result codes, and the nested enums for
 * download, upload, install and panel states. Nothing here holds state or runs logic; members are
 * const fields or enum types. Const values are copied into every calling assembly at compile time,
 * so a change here reaches other assemblies only after they are rebuilt. Several strings share the
 * same text across groups ("on", "normal", "message", "process", ".conf"), so a bare string
 * comparison cannot tell which group a value came from.
 */
namespace ZenlaVia.Core.Commons
{
    //定义常量
    public class ConstantDefine
    {
        /// <summary>
        /// Standard-mode size pair, 900 by 550, a width-to-height ratio of about 1.64; changing one
        /// of the two without the other changes that ratio.
        /// </summary>
        public const int 模式_标准_宽度 = 900;
        public const int 模式_标准_高度 = 550;

        /// <summary>
        /// Small-window pair, 350 by 100; as ints, 350 / 100 evaluates to 3, not 3.5, unless one
        /// side is cast to a floating type first.
        /// </summary>
        public const int 模式_小窗_宽度 = 350;
        public const int 模式_小窗_高度 = 100;

        //自动更新使用的分隔符
        public const char SEP_0 = ',';
        //自动更新使用的分隔符,字符串类型
        public const string SEP_1 = ",";
        /**
         * 自动更新使用的分隔符
         */
        public const string SEP_2 = "_";

        /**
         * 自动更新使用的分隔符
         */
        public const string SEP_3 = @"\";
        /**
         * 默认成功的状态标识
         */
        public const string SuccesseCode_Yes = "0";
        /**
         * 肯定
         */
        public const string Boolean_Yes = "1";
        /**
         * 否定
         */
        public const string Boolean_No = "2";
        /// <summary>
        /// Matches the text that bool.ToString() gives for true, unlike Boolean_Yes which is "1";
        /// string equality with == is case-sensitive, so "true" would not match it.
        /// </summary>
        public const string Boolean_True = "True";

        #region 常量
        /// <summary>从星期几开始
        /// 
        /// </summary>
        public const int DAY_OF_WEEK_FROM = 1;
        /// <summary>到星期几结束
        /// 
        /// </summary>
        public const int DAY_OF_WEEK_TO = 7;

        /// <summary>用户账号从该值开始编号
        /// 
        /// </summary>
        public const int USER_ID_BASE = 1000;

        /// <summary>安装目录字符串最大长度
        /// 
        /// </summary>
        public const int 安装目录字符串最大长度 = 16;

        /// <summary>存储当前登录账户的ID
        /// 
        /// </summary>
        public const string SESSION_ADMIN_USER_KEY = "SESSION_ADMIN_USER_KEY";
        /// <summary>用于主地址缓存的Key
        /// 
        /// </summary>
        public const string SESSION_KEY_MAIN = "__session_key_main__";
        /// <summary>界面元素ID连接符：“_”
        /// 
        /// </summary>
        public const string SPE_1 = "_";
        /// <summary>界面元素ID连接符：“[”
        /// 
        /// </summary>
        public const string SPE_2 = "[";
        /// <summary>界面元素ID连接符：“]”
        /// 
        /// </summary>
        public const string SPE_3 = "]";
        /// <summary>界面元素ID连接符：“-”
        /// 
        /// </summary>
        public const string SPE_4 = "-";
        /// <summary>界面元素ID连接符：“/”
        /// 
        /// </summary>
        public const string SPE_5 = "/";
        /// <summary>表单用户相关
        ///  
        /// </summary>
        public const string FORM_PERSION_KEY_PRE = "person[";

        /// <summary>表单标准Key前缀
        ///  
        /// </summary>
        public const string FORM_KEY_PRE = "_DTA_";

        /// <summary>语言环境：中文
        /// 
        /// </summary>
        public const string SESSION_LOCAL_VALUE_zh = "zh";
        /// <summary>语言环境：英文
        /// 
        /// </summary>
        public const string SESSION_LOCAL_VALUE_en = "en";

        /// <summary>文件类型扩展名：XML
        /// 
        /// </summary>
        public const string FILE_EXT_XML = ".xml";
        /// <summary>文件类型格式转换：XML
        /// 
        /// </summary>
        public const string FILE_FORMAT_XML = ".xml";
        #endregion

        /// <summary>请求结果：成功
        /// 
        /// </summary>
        public const string ResultCode_ok = "ok";
        /// <summary>
        /// Status code held as the string "200", not a number; it differs from ResultCode_ok ("ok")
        /// and from the int-valued LocalServerRespCode.成功200, so comparing it with an integer needs
        /// a conversion first.
        /// </summary>
        public const string ResultCode_200_ok = "200";
        /// <summary>
        /// Numeric-only codes kept as strings, so they compare by text: a value such as " 102" or
        /// "0102" does not equal "102".
        /// </summary>
        public const string ResultCode_102 = "102";
        public const string ResultCode_103 = "103";

        /// <summary>请求结果：失败
        /// 
        /// </summary>
        public const string ResultCode_error = "error";
        //网络异常，请求失败
        public const string ResultCode_net_error = "net error";
        //网络异常，请求失败
        public const string ResultMessage_net_error = "网络异常，请求失败";
        //请求失败
        public const string ResultCode_requst_fail = "request fail";
        //请求失败
        public const string ResultMessage_request_fail = "请求失败";


        /// <summary>模型文件夹名
        /// 
        /// </summary>
        public const string DefaultLocalModelPath = "wendang";
        /// <summary>本地默认服务端口
        /// 
        /// </summary>
        public const int DefaultLocalServerPort = 8000;
        /// <summary>本地默认服务端口
        /// 
        /// </summary>
        public const int DefaultLocalServerPort1 = 8019;
        /// <summary>本地默认服务端口
        /// 
        /// </summary>
        public const int DefaultLocalServerPort2 = 8009;
        /// <summary>本地默认服务地址模板
        /// 
        /// </summary>
        public const string DefaultLocalServerUrl = "http://localhost:#port#/filebim/";

        /// <summary>模板：端口
        /// 
        /// </summary>
        public const string TEMPL_PORT = "#port#";

        /// <summary>本地化组个服务器代号
        /// 
        /// </summary>
        public const string 本地化组个服务器代号_专业版_BriroRex = "BriroRex";
        /// <summary>
        /// Second server code beside "BriroRex"; the two values must stay distinct for the codes to
        /// tell servers apart.
        /// </summary>
        public const string 本地化组个服务器代号_专业版_WwwBdip = "WwwBdip";

        /// <summary>BDIP主窗口标题
        /// 
        /// </summary>
        public const string RenreViaMainWindowTitle = "BDIP";

        /// <summary>Bdip配置文件名
        /// 
        /// </summary>
        public const string Bdip配置文件名_Index = "Index";
        /// <summary>Bdip 公用的配置文档文件名后缀名
        /// 
        /// </summary>
        public const string Bdip配置文件名_后缀名 = ".conf";
        /// <summary>Bdip 公用的要打开的员工配置文件文件
        /// 
        /// </summary>
        public const string Bdip配置文件_导入_RenreViaConf = "RenreVia.conf";
        /// <summary>Bdip 用户配置文件名后缀名
        /// 
        /// </summary>
        public const string Bdip用户配置文件名_后缀名 = ".user.conf";

        /// <summary>BdipAutoUpdate的服务端列表下载文件的名称后缀名
        /// 
        /// </summary>
        public const string Bdip配置文件名_ResultEntity_后缀名 = ".reslutentity";
        /// <summary>RenreVia主目录内的Conf目录名
        /// 
        /// </summary>
        public const string Bdip配置文件_目录_Conf = @"\Conf\";
        /// <summary>RenreVia主目录内的Temp目录名
        /// 
        /// </summary>
        public const string Bdip配置文件_目录_Temp = @"\Temp\";
        /// <summary>RenreVia主目录内的Tomcat目录名
        /// 
        /// </summary>
        public const string Bdip配置文件_目录_Tomcat = @"\Tomcat\";
        /// <summary>RenreVia主目录内的Nginx目录名
        /// 
        /// </summary>
        public const string Bdip配置文件_目录_Nginx = @"\Nginx\";
        /// <summary>RenreVia主目录内的webapps目录名
        /// 
        /// </summary>
        public const string Bdip配置文件_目录_webapps = "webapps";
        /// <summary>RenreVia主目录内的Conf目录名
        /// 
        /// </summary>
        public const string Bdip配置文件_目录_Conf2 = "Conf";
        /// <summary>RenreVia主目录内的Temp目录名
        /// 
        /// </summary>
        public const string Bdip配置文件_目录_Temp2 = "Temp";
        /// <summary>RenreVia主目录内的Tomcat目录名
        /// 
        /// </summary>
        public const string Bdip配置文件_目录_Tomcat2 = "Tomcat";
        /// <summary>RenreVia主目录内的Nginx目录名
        /// 
        /// </summary>
        public const string Bdip配置文件_目录_Nginx2 = "Nginx";

        /// <summary>RenreVia主目录内的Update目录名
        /// 
        /// </summary>
        public const string Bdip自动更新文件_目录_Update2 = "Update";
        /// <summary>RenreVia主目录内的Update目录名
        /// 
        /// </summary>
        public const string Bdip自动更新文件_目录_Update = @"\Update\";
        /// <summary>BdipAutoUpdate的服务端列表下载文件的名称后缀名
        /// 
        /// </summary>
        public const string Bdip自动更新文件_文件_后缀名 = ".conf";
        /// <summary>BdipAutoUpdate的服务端列表名称
        /// 
        /// </summary>
        public const string Bdip自动更新文件_文件名_服务端更新列表名 = "index.list";
        /// <summary>BdipAutoUpdate的服务端列表下载文件的名称后缀名
        /// 
        /// </summary>
        public const string Bdip自动更新文件名_ResultEntity_后缀名 = ".reslutentity";

        /// <summary>Bdip 系统安装目录名称
        /// 
        /// </summary>
        public const string Bdip安装_安装目录_Install = @"\Install\";
        /// <summary>Bdip 运行环境文件
        /// 
        /// </summary>
        public const string Bdip安装_安装目录_运行环境文件 = "RenreVia.run.zip";
        /// <summary>Tomcat 安装文件 Server.xml
        /// 
        /// </summary>
        public const string Bdip安装_安装目录_Tomcat_serverxml = "server.xml";
        /// <summary>Tomcat 安装文件 Server.xml
        /// 
        /// </summary>
        public const string Bdip安装_安装目录_Tomcat_serverXxml = @"\conf\server.xml";
        /// <summary>Tomcat 安装模板 webapps
        /// 
        /// </summary>
        public const string Bdip安装_安装模板_Tomcat_webapps = "##webapps##";
        /// <summary>Bdip 系统缓存文件后缀
        /// 
        /// </summary>
        public const string Bdip系统缓存_后缀名 = ".cache";


        /// <summary>编辑状态：搜索
        /// 
        /// </summary>
        public const string 编辑状态_status_搜索 = "search";
        /// <summary>编辑状态：导入
        /// 
        /// </summary>
        public const string 编辑状态_status_导入 = "import";

        /// <summary>编辑状态：显示
        /// 
        /// </summary>
        public const string 编辑状态_status_显示 = "show";
        /// <summary>开关状态：开
        /// 
        /// </summary>
        public const string 开关状态_status_开 = "on";
        /// <summary>开关状态：关
        /// 
        /// </summary>
        public const string 开关状态_status_关 = "off";

        /// <summary>电源状态：开
        /// 
        /// </summary>
        public const string 电源状态_status_开 = "on";
        /// <summary>电源状态：关
        /// 
        /// </summary>
        public const string 电源状态_status_关 = "off";


        /// <summary>按键状态：普通
        /// 
        /// </summary>
        public const string 按键状态_status_普通 = "normal";
        /// <summary>按键状态：悬浮
        /// 
        /// </summary>
        public const string 按键状态_status_悬浮 = "hover";
        /// <summary>按键状态：点击
        /// 
        /// </summary>
        public const string 按键状态_status_点击 = "active";

        /// <summary>按键状态：未选中
        /// 
        /// </summary>
        public const string 按键状态_status_未选中 = "unselected";
        /// <summary>按键状态：选中
        /// 
        /// </summary>
        public const string 按键状态_status_选中 = "selected";

        /// <summary>最小化关闭条目：提醒消息
        /// 
        /// </summary>
        public const string 最小化关闭条目_status_消息 = "message";
        /// <summary>最小化关闭条目：登录前
        /// 
        /// </summary>
        public const string 最小化关闭条目_status_登录前 = "beforelogin";

        /// <summary>最小化关闭条目：登录后
        /// 
        /// </summary>
        public const string 最小化关闭条目_status_登录后 = "afterlogin";

        /// <summary>最小化关闭条目：最小化关闭
        /// 
        /// </summary>
        public const string 最小化关闭条目_status_最小化关闭 = "min_close";

        /// <summary>最小化关闭条目：关闭
        /// 
        /// </summary>
        public const string 最小化关闭条目_status_仅关闭 = "only_close";

        /// <summary>按钮状态_status_normal
        /// 
        /// </summary>
        public const string 按钮状态_status_normal = "normal";

        /// <summary>按钮状态_status_blue
        /// 
        /// </summary>
        public const string 按钮状态_status_blue = "blue";

        /// <summary>按钮状态_status_green
        /// 
        /// </summary>
        public const string 按钮状态_status_green = "green";

        /// <summary>按钮状态_status_red
        /// 
        /// </summary>
        public const string 按钮状态_status_red = "red";

        /// <summary>菜单：项目菜单
        /// 
        /// </summary>
        public const string 菜单_menu_项目 = "project";

        /// <summary>菜单：关于菜单
        /// 
        /// </summary>
        public const string 菜单_menu_关于 = "about";

        /// <summary>菜单：模型菜单
        /// 
        /// </summary>
        public const string 菜单_menu_模型 = "model";
        /// <summary>菜单：配置菜单
        /// 
        /// </summary>
        public const string 菜单_menu_配置 = "config";

        /// <summary>菜单：用户信息
        /// 
        /// </summary>
        public const string 菜单_menu_用户信息 = "userinfo";

        /// <summary>菜单：模型上传
        /// 
        /// </summary>
        public const string 菜单_menu_模型上传 = "modelupload";

        /// <summary>菜单：多模操作
        /// 
        /// </summary>
        public const string 菜单_menu_多模操作 = "multimodel";

        /// <summary>菜单：DWG
        /// 
        /// </summary>
        public const string 菜单_menu_DWG = "dwg";

        /// <summary>菜单：拆模
        /// 
        /// </summary>
        public const string 菜单_menu_拆模 = "extractmodel";

        /// <summary>菜单：模型转化
        /// 
        /// </summary>
        public const string 菜单_menu_模型转换 = "modeltrans";

        /// <summary>菜单：进入平台
        /// 
        /// </summary>
        public const string 菜单_menu_进入平台 = "link_bdipcloud";

        /// <summary>
        /// "message" is also the text of 最小化关闭条目_status_消息, so a string check alone cannot say
        /// which group a "message" value belongs to; unlike most menu codes, it has no lowercase
        /// alias in PanelCode.
        /// </summary>
        public const string 菜单_menu_消息 = "message";
        public const string 菜单_menu_注销 = "logout";

        /// <summary>多模：加入模型、设置模型
        /// 
        /// </summary>
        public const string 多模_加入模型 = "imp";
        public const string 多模_设置模型 = "set";

        /// <summary>第三方登录：红瓦
        /// 
        /// </summary>
        public const string 第三方登录_红瓦 = "hongwa";

        /// <summary>第三方登录：QQ
        /// 
        /// </summary>
        public const string 第三方登录_QQ = "qq";

        /// <summary>第三方登录：微信
        /// 
        /// </summary>
        public const string 第三方登录_微信 = "weixin";

        /// <summary>处理状态：无
        /// 
        /// </summary>
        public const string 处理状态_status_无 = "";

        /// <summary>处理状态：处理中
        /// 
        /// </summary>
        public const string 处理状态_status_处理中 = "process";

        /// <summary>处理状态：处理成功
        /// 
        /// </summary>
        public const string 处理状态_status_处理成功 = "success";

        /// <summary>处理状态：处理失败
        /// 
        /// </summary>
        public const string 处理状态_status_处理失败 = "fail";

        /// <summary>登录图标：平台
        /// 
        /// </summary>
        public const string 登录图标_status_平台 = "f1";

        /// <summary>登录图标：用户名
        /// 
        /// </summary>
        public const string 登录图标_status_用户名 = "f2";

        /// <summary>登录图标：密码
        /// 
        /// </summary>
        public const string 登录图标_status_密码 = "f3";

        /// <summary>模型上传类型：离线包上传
        /// 
        /// </summary>
        public const string 模型上传类型_1_离线包上传 = "1";

        /// <summary>模型上传类型：离线包上传2
        /// 
        /// </summary>
        public const string 模型上传类型_2_离线包上传2 = "2";

        /// <summary>模型上传类型：离线包分块上传
        /// 
        /// </summary>
        public const string 模型上传类型_11_离线包分块上传 = "11";

        /// <summary>窗体_小_宽度
        /// 
        /// </summary>
        public const int 窗体_小_宽度 = 430;

        /// <summary>窗体_大_宽度
        /// 
        /// </summary>
        public const int 窗体_大_宽度 = 1000;

        /// <summary>窗体_小_高度
        /// 
        /// </summary>
        public const int 窗体_小_高度 = 400;

        /// <summary>窗体_大_高度
        /// 
        /// </summary>
        public const int 窗体_大_高度 = 600;

        /// <summary>调用者_revit插件
        /// 
        /// </summary>
        public const string 调用者_revit插件 = "callby=revit";

        /// <summary>接口模式：默认
        /// 
        /// </summary>
        public const string 接口模式_1_默认 = "1";

        /// <summary>接口模式：云平台简约版
        /// 
        /// </summary>
        public const string 接口模式_2_云平台简约版 = "2";

        /// <summary>消息提示_未检测到火狐器
        /// 
        /// </summary>
        public const string 消息提示_请安装火狐或谷哥浏览器 = "未检测到火狐器，请安装火狐浏览器";
        /// <summary>消息提示_浏览器打开失败
        /// 
        /// </summary>
        public const string 消息提示_浏览器打开失败 = "浏览器打开失败";

        //NOTE 文件后缀_svf
        public const string 文件后缀_svf = ".svf";
        //NOTE 文件后缀_f2d
        public const string 文件后缀_f2d = ".f2d";
        //NOTE 文件后缀_zip
        public const string 文件后缀_zip = ".zip";

        /// <summary>
        /// Segments of a cloud-conversion path kept without separators; joining "cloudtrans" and
        /// "down" with SPE_5 gives "cloudtrans/down".
        /// </summary>
        public const string 路径_云端转化 = "cloudtrans";
        public const string 路径_云端转化_下载 = "down";
        /// <summary>
        /// "process" is the same text as 处理状态_status_处理中, so the two are indistinguishable in
        /// string checks.
        /// </summary>
        public const string 路径_云端转化_处理中 = "process";

        /// <summary>一键登录： 登陆完成
        /// 
        /// </summary>
        public const string 一键登录_登陆完成 = "插件已登陆";

        /// <summary>模型_model_下载
        /// 
        /// </summary>
        public const string 模型_model_下载 = "download";

        /// <summary>模型_model_暂停
        /// 
        /// </summary>
        public const string 模型_model_暂停 = "suspend";

        /// <summary>模型_model_优先下载
        /// 
        /// </summary>
        public const string 模型_model_优先下载 = "first_download";

        /// <summary>模型_model_删除
        /// 
        /// </summary>
        public const string 模型_model_删除 = "delete_model";

        /// <summary>模型_model_全局搜索
        /// 
        /// </summary>
        public const string 模型_model_全局搜索 = "global_search";

        ///文件块上传大小 3MB=3145728
        public const int FILE_UPLOAD_BLOCK_SIZE = 3145728;

        //上传资料类型：模型源文件
        public const string FILE_TYPE_SOURCE = "1";

        //上传资料类型：模型
        public const string FILE_TYPE_MODEL = "0";

        /// <summary>
        /// Upload outcome with explicit values 0 and 1; an integer such as 2 cast to this type has
        /// no name, and Enum.IsDefined returns false for it.
        /// </summary>
        public enum UploadTaskStatus
        {
            未上传 = 0, 
            上传成功=1,
        }

        /// <summary>
        /// Only the first member has an explicit value; each later one counts up by one, so 等待下载 is
        /// 1 and 已删除 is 6. Inserting a member mid-list shifts every value after it, which would
        /// change the meaning of any integer already stored for these states.
        /// </summary>
        public enum DownloadState
        {
            未定义 = 0,
            等待下载,
            下载中,
            下载成功,
            下载失败, 
            文件不存在 ,
            已删除
        }
        /// <summary>
        /// Shorter download state set, 未下载 0 through 下载失败 3. Its 下载中, 下载成功 and 下载失败 share names
        /// with DownloadState but have other numbers (1, 2, 3 here, 2, 3, 4 there), so casting
        /// DownLoadStatex.下载中 (1) to DownloadState gives 等待下载.
        /// </summary>
        public enum DownLoadStatex
        {
            未下载 = 0,
            下载中,
            下载成功,
            下载失败
        }

        /// <summary>
        /// Values start at 1, so default(MuiltModelActionTypeDefine), which is 0, matches no
        /// member. MergeModel and DiffModel share the values of 模型合并 (1) and 模型对比 (2); either name
        /// parses to the same value, but turning that value back into text may yield either name.
        /// </summary>
        public enum MuiltModelActionTypeDefine
        {
            模型合并= 1,
            模型对比 = 2,
            转化DWG = 3,
            MergeModel = 模型合并,
            DiffModel = 模型对比,
        }

        /// <summary>
        /// Prefix for source-model file names: "sourcemodel-" + "a.zip" gives "sourcemodel-a.zip";
        /// the trailing hyphen means a StartsWith check on this text does not match "sourcemodelx".
        /// </summary>
        public const string SourceModelFileNamePreTag = "sourcemodel-";

        /// <summary>
        /// 普通模型 takes 0, then 原模型 1 and 对比模型 2, so an unset field of this type reads as 普通模型.
        /// </summary>
        public enum DiffModelTypeDefine
        {
            普通模型 = 0,
            原模型,
            对比模型
        }

        /// <summary>
        /// Conversion stages run 0 to 2 in declared order; 初始化 is 0 and so is the value an unset
        /// field starts with.
        /// </summary>
        public enum ModelTransState
        {
            初始化 = 0,
            转化中,
            转换完
        }

        /// <summary>
        /// Install states run 0 to 3; 未安装 is 0, so a default value reads as not installed.
        /// </summary>
        public enum InstallState
        {
            未安装 = 0,
            安装中,
            安装成功,
            安装失败
        }

        /// <summary>
        /// Each code equals the number in its name; the values jump from 204 to 404, so casting an
        /// int such as 205 produces an unnamed value.
        /// </summary>
        public enum LocalServerRespCode
        {
            成功200 = 200,
            参数错误201 = 201,
            平台不匹配202 = 202,
            用户名不匹配203 = 203,
            本地模型文件不存在204 = 204,
            文件不存在404 = 404
        }

        /// <summary>
        /// Explicit values 0 to 2, so reordering these lines does not change any number.
        /// </summary>
        public enum ModelTreeNodeType
        {
            文件夹 = 0,
            模型文件 = 1,
            其他文件 = 2,
        }

        /// <summary>
        /// Explicit values 0 to 2; 模型新建 is 0 and therefore the default of an unset field.
        /// </summary>
        public enum ModelUploadType
        {
            模型新建 = 0,
            模型更新 = 1,
            资料更新 = 2
        }

        /// <summary>
        /// Only one named value, 0; any other integer cast to this type has no name.
        /// </summary>
        public enum NotifyTypeDefine
        {
            上传模型文件 = 0,
        }

        public enum AutoUpdateKind
        {
            主程序 = 0,
            服务器连接配置 = 1
        }

        //自动更新模式
        public enum AutoUpdateMode
        {
            /// <summary>
            /// 强制升级 is 0 and therefore the default of an unset AutoUpdateMode, while asking the
            /// user needs the explicit 1.
            /// </summary>
            强制升级 = 0,
            询问用户 = 1,
        }

        //安装步骤
        public enum InstallStep
        {
            /// <summary>
            /// 初始安装 has no explicit value and takes 0; the next member jumps to 2, so no step has
            /// the value 1, and 服务器连接切换 through 微信账号登录 run 2 to 6. Comparing steps with &lt; or
            /// &gt; follows these numbers.
            /// </summary>
            初始安装,
            服务器连接切换 = 2,
            正常登录 = 3,
            红瓦账号登录 = 4,
            QQ账号登录 = 5,
            微信账号登录 = 6,
        }

        /// <summary>版本许可请求类型定义
        /// <para> 用于ET平台许可证请求时 名字中包含的关键字的定义；区分轻量化 和 多模</para>
        /// </summary>
        public enum LicenseRequestTypeDefine
        {
            /// <summary>
            /// ALL is 0 and the next two count on to 1 and 2. transDwg and MultiModel are aliases,
            /// so transDwg equals 默认值轻量化授权 (1) and MultiModel equals 多模授权 (2), and ToString on
            /// either value may return either of its names.
            /// </summary>
            ALL = 0,
            默认值轻量化授权,
            多模授权,
            transDwg = 默认值轻量化授权,
            MultiModel = 多模授权
        }

        #region  界面面板代号
        /// <summary>主窗体中的子功能面板
        /// 
        /// </summary>
        public enum PanelCode
        {
            /// <summary>
            /// Panels without explicit values number from 0 in listed order: 安装面板 0, 项目面板 2, 多模操作面板
            /// 10, 拆模面板 12.
            /// </summary>
            安装面板,
            登录面板,
            项目面板,
            模型面板,
            配置面板,
            关于面板,
            我的面板,
            消息面板,
            模型上传面板,
            模型转换面板,
            多模操作面板,
            DWG面板,
            拆模面板,
            /// <summary>
            /// The lowercase aliases share values with the panels above and spell the same text as
            /// the matching 菜单_menu_ constants, so Enum.Parse on "multimodel" returns 10, 多模操作面板.
            /// Menu codes with no alias here, such as "modeltrans" or "logout", make Enum.Parse
            /// throw instead.
            /// </summary>
            project = 项目面板,
            model = 模型面板,
            config = 配置面板,
            about = 关于面板,
            userinfo = 我的面板,
            modelupload = 模型上传面板,
            multimodel = 多模操作面板,
            dwg = DWG面板,
            extractmodel = 拆模面板,
            /// <summary>
            /// None takes -1, outside the 0-based range, so it never equals a listed panel; the
            /// default value of this type is 0, which is 安装面板, not None.
            /// </summary>
            None = -1,
            /// <summary>
            /// state and exit are computed from 拆模面板 and become 13 and 14; a member added right
            /// after 拆模面板 without an explicit value would also take 13 and share it with state.
            /// </summary>
            state = 拆模面板 + 1,
            exit = 拆模面板 + 2
        }
        #endregion

        #region  模型上传资料内容枚举类型
        /// <summary>
        /// Explicit values 0 to 6. Here 模型对比 is 1 and 模型合并 is 2, the reverse of
        /// MuiltModelActionTypeDefine, so casting a value from one enum to the other swaps merge
        /// and compare.
        /// </summary>
        public enum UploadMode
        {
            默认模型轻量化 = 0,
            模型对比 = 1,
            模型合并 = 2,
            DWG模型轻量化 = 3,
            Naviswork = 4,
            Revit = 5,
            拆模构件提取 = 6,
        }
        #endregion
    }
}
