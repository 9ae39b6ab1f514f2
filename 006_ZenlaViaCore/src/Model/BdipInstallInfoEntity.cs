/*
 * Holds the values written for an installed program's uninstall registry entry, and derives the
 * icon and uninstall command from the install and uninstaller paths when none were set. Contact
 * and Publisher both return the company name field, so setting CompanyName changes all three.
 * UninstallString2Part splits the uninstall command into executable and arguments, for both the
 * "-uninstall" form and the form with "/U:" options. The installer-version checks tell the two
 * installer kinds apart.
 */
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using Microsoft.Win32;

namespace ZenlaVia.Core.Model
{
    /// <summary>
    /// 描述：BDIP安装信息实体类
    /// </summary>
    public class BdipInstallInfoEntity
    {
        /// <summary>
        /// 注册表节点名称
        /// </summary>
        public string RegistryKeyNodeName { get; set; }

        #region 注册表信息
        //注册表中已有信息
        public string Contact { get { return this.companyName; } }
        /// <summary>
        /// {"客户端"|"插件"
        /// </summary>
        public string InstallLocation { get; set; }
        /// <summary>
        /// {"BDIP客户端"|"BDIP系统插件"
        /// </summary>
        public string DisplayName { get; set; }
        /// <summary>
        /// {"[2019.06.20]",
        /// </summary>
        public string DisplayVersion { get; set; }
        /// <summary>
        /// uri
        /// </summary>
        public string HelpLink { get; set; }
        /// <summary>
        /// {0|1|2},为什么是32位，不支持部分属性为64位
        /// </summary>
        public int NoModify { get; set; }
        /// <summary>
        /// {0|1|2},为什么是32位，不支持部分属性为64位
        /// </summary>
        public int NoRepair { get; set; }
        /// <summary>
        /// 发布者，取公司名称
        /// </summary>
        public string Publisher { get {return this.companyName;} }
        /// <summary>
        /// uri,
        /// </summary>
        public string URLInfoAbout { get; set; }
        /// <summary>
        /// {"卸载程序路径"
        /// </summary>
        public string UninstallExePath { get; set; }
        #endregion

        /// <summary>
        /// Cache for the quoted command built by the UninstallString getter; unlike the
        /// UninstallExePath property, it holds the path with its quotes and the "-uninstall"
        /// argument.
        /// </summary>
        private string uninstallExePath;


        /// <summary>
        /// 公司名称，不具备实际意义
        /// </summary>
        private string companyName = InstallInfoDefine.CompanyName;
        /// <summary>
        /// Reads and writes the same field that Contact and Publisher return; the default comes
        /// from InstallInfoDefine.CompanyName.
        /// </summary>
        public string CompanyName { get { return this.companyName; } set { this.companyName = value; } }

        /// <summary>
        /// 公司网站，不具备实际意义，在构造中使用
        /// url格式
        /// </summary>
        private string companyUrl = InstallInfoDefine.CompanyUrl;
        public string CompanyUrl { get { return this.companyUrl; } set { this.companyUrl = value; } }




        /// <summary>
        /// 根节点下没有值
        /// "DisplayIcon"="{icon}"
        /// {icon} 图片路径 {string.Format("{0}\\logo.ico",InstallLocation)}
        /// 如果为空时，在构造取时要用{InstallLocation}\\logo.ico
        /// </summary>
        private string displayIcon;
        public string DisplayIcon
        {
            get
            {
                // Derived only while no icon is stored, and the derived value is then kept, so a
                // later InstallLocation change does not update it. Example: InstallLocation D:\App
                // gives "D:\App\assets\icon\logo.ico" with surrounding quotes. If both are empty,
                // the stored null or empty value is returned.
                if (string.IsNullOrEmpty(displayIcon))
                {
                    if (!string.IsNullOrEmpty(InstallLocation))
                    {
                        displayIcon = "\"" + string.Format("{0}\\assets\\icon\\logo.ico", InstallLocation) + "\"";
                    }
                }
                return displayIcon;
            }
            set { displayIcon = value; }
        }


        /// <summary>
        /// 程序版本号编码文件(安装程序使用到，应该不会被序列化)
        /// </summary>
        public string InstallerVersion { get; set; }

        /// <summary>
        /// 根节点下没有值
        /// </summary>
        private string uninstallString;
        /// <summary>
        /// 格式为
        ///  UninstallString="exePath/exeName""-uninstall"
        ///  exePath/exeName      卸载程序路径
        /// </summary>
        public string UninstallString
        {
            get
            {
                if (string.IsNullOrEmpty(uninstallString))
                {
                    if (!string.IsNullOrEmpty(UninstallExePath))
                    {
                        uninstallExePath = "\"" + UninstallExePath + "\" \"-uninstall\"";
                    }

                    return uninstallExePath;
                }
                else
                {
                    return uninstallString;
                }
            }
            set
            {
                uninstallString = value;
            }
        }

        /// <summary>
        /// 是否是一代安装程序
        /// </summary>
        /// <returns></returns>
        public bool ReadIsInstallerVersionOne() {

            // An empty InstallerVersion counts as kind one, so such an entry is never reported as
            // kind two.
            return string.IsNullOrEmpty(InstallerVersion) || InstallInfoDefine.安装程序版本_一代 == InstallerVersion;
        }

        /// <summary>
        /// 是否是二代安装程序
        /// </summary>
        /// <returns></returns>
        public bool ReadIsInstallerVersionTwo()
        {

            return InstallInfoDefine.安装程序版本_二代 == InstallerVersion;
        }


        /// <summary>
        /// 将一代安装程序中的UninstallString属性分为各个部件
        /// </summary>
        /// <returns></returns>
        public UninstallStringEntity UninstallString2Part() {

            UninstallStringEntity part = new UninstallStringEntity();

            string splitStr = "\"/U:";
            if (!string.IsNullOrEmpty(UninstallString) && UninstallString.IndexOf(splitStr) > 0)
            {
                int splitIndex = UninstallString.IndexOf(splitStr);
                part.ExeArgs = UninstallString.Substring(splitIndex);
                part.ExePath = UninstallString.Substring(0, splitIndex).Trim();
            }
            if (!part.ReadIsOk()) {
                splitStr = "\"-uninstall";
                if (!string.IsNullOrEmpty(UninstallString) && UninstallString.IndexOf(splitStr) > 0)
                {
                    int splitIndex = UninstallString.IndexOf(splitStr);
                    part.ExeArgs = UninstallString.Substring(splitIndex);
                    part.ExePath = UninstallString.Substring(0, splitIndex).Trim();
                }
            }

            

            return part;
        }
    }
}
