/*
 * Builds the fixed file paths inside an install directory from one root path. Each getter joins
 * the paths on every read, so changing TargetPath changes all three results. Install writes the
 * JSON file list to the same path that uninstall reads it back from.
 */
using System.IO;

namespace RenreViaLoader.Core.Model
{
    /// <summary>
    /// 安装目标路径
    /// </summary>
    public class InstallPathEntity
    {
        public InstallPathEntity(string targetPath)
        {
            TargetPath = targetPath;
        }

        public string TargetPath { get; set; }

        //安装后的 RenreVia.exe
        public string TargetPath_Application_RenreVia_Exe
        {
            get { return Path.Combine(TargetPath, "RenreVia.exe"); }
        }

        //安装后的安装程序（卸载程序）RenreViaLoader.exe
        public string TargetPath_Application_Loader_Exe
        {
            get { return Path.Combine(TargetPath, "RenreViaLoader.exe"); }
        }

        //安装文件列表，卸载时读取
        public string TargetPath_InstallfileList
        {
            get { return Path.Combine(TargetPath, "InstallfileList.json"); }
        }
    }
}
