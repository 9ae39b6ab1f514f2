using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ZenlaVia.Core.Log
{
    /// <summary>
    /// Machine-wide folders of the program (under ProgramData) and the drives that can be used.
    /// </summary>
    public class DriverUtil
    {
        /// <summary>
        /// %ProgramData%\RenreVia: cache, logs and engine data shared by all users.
        /// </summary>
        public static string PragramData_RenreVia
        {
            get
            {
                return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RenreVia");
            }
        }

        /// <summary>
        /// Fonts folder handed to the DWG engine.
        /// </summary>
        public static string PragramData_RenreVia_BimEngineDwg_CLI_Fonts
        {
            get
            {
                return Path.Combine(PragramData_RenreVia, "BimEngineDwg", "CLI", "Fonts");
            }
        }

        /// <summary>
        /// Drives that are ready (mounted and readable).
        /// </summary>
        public static List<DriveInfo> GetReadyDriver()
        {
            return DriveInfo.GetDrives().Where(d => d.IsReady).ToList();
        }
    }
}
