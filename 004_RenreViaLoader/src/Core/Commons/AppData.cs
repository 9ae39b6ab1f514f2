using RenreViaLoader.Core.Model;

namespace RenreViaLoader.Core.Commons
{
    /// <summary>
    /// 安装程序运行数据
    /// </summary>
    public class AppData
    {
        /// <summary>
        /// 由卸载项调用（启动参数 -uninstall），显示卸载界面
        /// </summary>
        public static bool IsCallbyUninstall = false;
        /// <summary>
        /// 升级过程调用（启动参数 -upgrade），立即卸载，完成后退出
        /// </summary>
        public static bool IsCallbyUninstallNow = false;
        /// <summary>
        /// 已勾选用户协议且没有运行中的程序
        /// </summary>
        public static bool IsReadyForInstall = false;
        /// <summary>
        /// 安装路径
        /// </summary>
        public static string installPath = "";
        /// <summary>
        /// 运行中程序的检查结果
        /// </summary>
        public static CheckProcessEntity CheckProcessData = new CheckProcessEntity();

        //下载地址（平台网站）
        public static string XiazaiUrl { get { return ZenlaVia.Core.Commons.AppData.BdipCloudServerUrl; } }
        //用户协议
        public static string AgreementLicenseUrl { get { return ZenlaVia.Core.Commons.AppData.AgreementLicenseUrl; } }
    }
}
