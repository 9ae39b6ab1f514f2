/*
 * Collects full file paths and two lists of registry entry names. Each list is created empty on
 * first read.
 */
using System.Collections.Generic;
using System.IO;

namespace ZenlaVia.Core.Model
{
    public class InstallfileListEntity
    {
        /// <summary>
        /// 目录下文件路径列表,全路径列表
        /// </summary>
        private List<string> fileList;
        public List<string> FileList
        {
            get {
                // Because of lazy creation a reader never gets null, even after the setter assigns
                // null; the next read makes a new empty list.
                if (fileList == null) {
                    fileList = new List<string>();
                }
                return fileList;
            }
            set { fileList = value; }
        }

        /// <summary>
        /// 设置为本类，因为 amx报没有返回对象无法链式调用
        /// </summary>
        /// <param name="fileInfo"></param>
        /// <returns></returns>
        public InstallfileListEntity AppendFileList(FileInfo fileInfo) {

            // Stores FullName, so a null fileInfo throws. Returning this lets calls chain, e.g.
            // list.AppendFileList(a).AppendFileList(b).
            this.FileList.Add(fileInfo.FullName);
            return this;
        }


        /// <summary>
        /// 注册表HKEY_CLASSES_ROOT下的istallExeList，用于遍历并更改相关注册表中的值
        /// </summary>
        private List<string> regeditClassesRoot;
        /// <summary>
        /// Names of entries under HKEY_CLASSES_ROOT; like the other lists, it is recreated empty
        /// when read while null.
        /// </summary>
        public List<string> RegeditClassesRoot
        {
            get
            {
                if (regeditClassesRoot == null)
                {
                    regeditClassesRoot = new List<string>();
                }
                return regeditClassesRoot;
            }
            set { regeditClassesRoot = value; }
        }


        /// <summary>
        /// 注册表HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Uninstall下的istallExeList，
        /// 用于遍历并更改相关注册表中的值
        /// </summary>
        private List<string> regeditUninstall;
        public List<string> RegeditUninstall
        {
            get
            {
                if (regeditUninstall == null)
                {
                    regeditUninstall = new List<string>();
                }
                return regeditUninstall;
            }
            set { regeditUninstall = value; }
        }
    }
}
