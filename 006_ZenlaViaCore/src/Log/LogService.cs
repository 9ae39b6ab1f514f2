using System;
using System.Diagnostics;
using System.IO;

namespace ZenlaVia.Core.Log
{
    /// <summary>
    /// Text logs under %ProgramData%\RenreVia\Log. Logging never throws.
    /// </summary>
    public class LogService
    {
        private static readonly object locker = new object();

        public static string LogPath
        {
            get { return Path.Combine(DriverUtil.PragramData_RenreVia, "Log"); }
        }

        /// <summary>
        /// Appends the lines, with the time, to RenreVia.log.
        /// </summary>
        public static void Log(params string[] lines)
        {
            Write("RenreVia.log", lines);
        }

        /// <summary>
        /// Appends to the log of the day (yyyy-MM-dd.log).
        /// </summary>
        public static void LogDay(string message)
        {
            Write(DateTime.Now.ToString("yyyy-MM-dd") + ".log", message);
        }

        /// <summary>
        /// Appends to the log named after the running program (e.g. RenreViaLoader.log).
        /// </summary>
        public static void LogByName(string message)
        {
            Write(Process.GetCurrentProcess().ProcessName + ".log", message);
        }

        private static void Write(string fileName, params string[] lines)
        {
            try
            {
                lock (locker)
                {
                    Directory.CreateDirectory(LogPath);
                    File.AppendAllText(Path.Combine(LogPath, fileName),
                        DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + " " + string.Join(Environment.NewLine, lines ?? new string[0]) + Environment.NewLine);
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
