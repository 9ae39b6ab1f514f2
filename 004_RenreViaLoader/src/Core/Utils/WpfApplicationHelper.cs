/*
 * Exposes the application's working folder, backed by the shared AppData.ProgramWorkFilePath,
 * along with the executable path and the 32-bit Program Files locations.
 */
using RenreViaLoader.Core.Commons;
using System;
using System.Windows.Threading;

namespace RenreViaLoader.Core.Utils
{
    public class WpfApplicationHelper
    {
        public static string ApplicationPath
        {
            get
            {
                // Until a value is set, this falls back to the process's current directory with a
                // trailing backslash.
                if (string.IsNullOrEmpty(AppData.ProgramWorkFilePath))
                {
                    return Environment.CurrentDirectory + "\\";
                }
                else
                {
                    return AppData.ProgramWorkFilePath;
                }
            }
            set
            {
                AppData.ProgramWorkFilePath = value;
            }
        }

        /// <summary>
        /// 应用运行路径
        /// </summary>
        public static string ApplicationRunPath
        {
            get
            {
                // Full path of the running executable; RegistryKeyUtil quotes this path into the
                // URL protocol command.
                return System.Windows.Forms.Application.ExecutablePath;
            }
        }

        public static string SystemInstallPath_ProgramFilesX86
        {
            get
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86);
            }
        }

        public static string SystemInstallPath_ProgramFilesX86_RenreVia
        {
            get
            {
                return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "CydetecRenreVia");
            }
        }
    }
}
