/*
 * Tells whether a zip package holds a file with a given name in any folder. It is used for the
 * lightweight package, where entry names are decoded with a chosen code page.
 */
using ICSharpCode.SharpZipLib.Zip;
using System;
using System.IO;
using System.Text;

namespace RenreVia.BimEngine.Navisworks.Utility
{
    /// <summary>
    /// 轻量化包（zip）的检查
    /// </summary>
    public static class ZipHelper
    {
        /// <summary>
        /// 包中是否有名为 entryName 的文件（任意目录下）；条目名按 encodingName 编码读取
        /// </summary>
        public static bool hasModelSdb(string zipPath, string password, string entryName, string encodingName)
        {
            if (!File.Exists(zipPath))
            {
                return false;
            }
            try
            {
                // ZipStrings.CodePage is static, so this code page stays in force for later
                // SharpZipLib use in the process. An unknown encoding name throws and ends up as
                // false.
                ZipStrings.CodePage = Encoding.GetEncoding(encodingName).CodePage;
                using (ZipFile zip = new ZipFile(zipPath))
                {
                    if (!string.IsNullOrEmpty(password))
                    {
                        zip.Password = password;
                    }
                    foreach (ZipEntry entry in zip)
                    {
                        // Backslashes are normalised and only the file name is compared, ignoring
                        // case, so "data\model.sdb" matches "MODEL.SDB". Directory entries are
                        // skipped.
                        if (entry.IsFile && string.Equals(Path.GetFileName(entry.Name.Replace('\\', '/')), entryName, StringComparison.OrdinalIgnoreCase))
                        {
                            return true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Read errors are logged and then give false, so a damaged package looks the same
                // as one without the entry.
                LogService.Log("读取轻量化包失败：" + zipPath, ex.Message);
            }
            return false;
        }
    }
}
