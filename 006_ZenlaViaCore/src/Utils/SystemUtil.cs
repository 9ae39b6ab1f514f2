/*
 * Helpers for processes, ports and install paths on the host machine. One group checks TCP
 * listeners and ends the process holding a port by parsing netstat output from a hidden cmd.exe.
 * Another starts scripts or executables, waits for them and, in RunExeBatProcess, combines
 * progress lines from standard output into one percentage. These launchers log failures through
 * LogService and swallow them, so callers get null, -1 or nothing instead of an exception. The
 * remaining methods build fixed tool and home paths under the machine-wide CommonApplicationData
 * folder; they never check that the files exist.
 */
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.NetworkInformation;
using System.Text.RegularExpressions;
using Debug = System.Diagnostics.Debug;

namespace ZenlaVia.Core.Utils
{
    public class SystemUtil
    {
        /// <summary>
        /// 检查是否被占用
        /// </summary>
        /// <param name="port"></param>
        /// <returns></returns>
        public static bool CheckPortInUse(int port)
        {
            // Only active TCP listeners are checked, so a port held by UDP or by an outgoing TCP
            // connection counts as free.
            bool inUse = false;

            IPGlobalProperties ipGlobalPro = IPGlobalProperties.GetIPGlobalProperties();

            //获取所有活动的 TCP 侦听程序
            IPEndPoint[] ipEndPoints = ipGlobalPro.GetActiveTcpListeners();

            foreach (IPEndPoint enpoint in ipEndPoints)
            {
                if (enpoint.Port == port)
                {
                    inUse = true;
                    break;
                }
            }
            return inUse;
        }

        /// <summary>
        /// GetSystemInfo
        /// </summary>
        /// <returns></returns>
        public static string GetSystemInfo()
        {
            return Environment.OSVersion.ToString();
        }
        /// <summary>
        /// Detect3264s
        /// </summary>
        /// <returns></returns>
        public static string Detect3264s()
        {
            // The string form of Detect3264: "64" or "32".
            return Detect3264().ToString();
        }

        /// <summary>
        /// Detect3264
        /// </summary>
        /// <returns></returns>
        public static int Detect3264() 
        {
            // Reports the bitness of the operating system, not of this process, so a 32-bit
            // process on 64-bit Windows still gets 64.
            return Environment.Is64BitOperatingSystem ? 64 : 32;
        } 

        /// <summary>
        /// 停止端口被占用
        /// </summary>
        /// <param name="port"></param>
        public static void StopProcess(int port)
        {
            try
            {
                // cmd.exe runs with redirected streams so netstat can be typed in and its lines
                // read back. Queuing "exit" ends the shell, so the read loop reaches the end of
                // the stream.
                Process process = new Process();
                process.StartInfo.FileName = "cmd.exe";
                process.StartInfo.UseShellExecute = false;
                process.StartInfo.RedirectStandardInput = true; //接受来自调用程序的输入信息
                process.StartInfo.RedirectStandardOutput = true;//把外部程序输出写到StandardOutput流中(这里是c:/cmd.exe)
                process.StartInfo.RedirectStandardError = true;
                process.StartInfo.CreateNoWindow = true;
                process.Start();

                // findstr matches the digits anywhere in a line, so lines for other ports that
                // contain them also come back. The check on the local address column below narrows
                // these.
                process.StandardInput.WriteLine("netstat -ano|findstr " + port);
                process.StandardInput.WriteLine("exit");
                Regex reg = new Regex("//s+", RegexOptions.Compiled);
                string line = null;
                while ((line = process.StandardOutput.ReadLine()) != null)
                {
                    line = line.Trim();
                    if (line.StartsWith("TCP", StringComparison.OrdinalIgnoreCase))
                    {
                        line = reg.Replace(line, ",");
                        // After splitting on spaces, the columns are protocol, local address,
                        // remote address, state and PID. Index 1 is the local address and index 4
                        // the owning process id.
                        var arrPortInfo = line.Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);

                        // A line counts only when its local address ends with ":" and the port. A
                        // match in the remote column is ignored, and port 80 does not match 8080.
                        if (arrPortInfo[1].EndsWith(":" + port))//根据端口进行筛选
                        {
                            try
                            {
                                Console.WriteLine(port + "端口的进程ID：{0}", arrPortInfo[4]);
                                int pidInt = Int32.Parse(arrPortInfo[4]);
                                // A PID of 0 is skipped. A failure for one line is logged, and the
                                // loop moves on to the next line.
                                if (pidInt > 0)
                                {
                                    //杀死进程
                                    Process endProcess = Process.GetProcessById(pidInt);
                                    endProcess.Kill();
                                }
                            }
                            catch (Exception ex)
                            {
                                LogService.Log(ex.Message, ex.StackTrace);
                            }
                        }
                    }
                }
                process.Close();
            }
            catch (Exception ex2)
            {
                LogService.Log(ex2.Message, ex2.StackTrace);
            }
        }

        /// <summary>
        /// Runbat
        /// </summary>
        /// <param name="batRunFile"></param>
        /// <param name="hasWindow"></param>
        public static void Runbat(string batRunFile, bool hasWindow)
        {
            // Delegates with a fixed argument string; the three-argument overload passes other
            // arguments.
            Runbat(batRunFile, hasWindow, string.Format("10"));
        }
        /// <summary>
        /// Runbat
        /// </summary>
        /// <param name="batRunFile"></param>
        /// <param name="hasWindow"></param>
        /// <param name="args"></param>
        public static void Runbat(string batRunFile, bool hasWindow, string args)
        {
            Process process = null;
            try
            {
                process = new Process();
                process.StartInfo.FileName = batRunFile;
                process.StartInfo.Arguments = args;
                process.StartInfo.CreateNoWindow = false;
                // With hasWindow false, shell execution is turned off because CreateNoWindow has
                // no effect while UseShellExecute is true, and the window style is set to hidden.
                if (!hasWindow)
                {
                    process.StartInfo.UseShellExecute = false;
                    process.StartInfo.CreateNoWindow = true;
                    process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                }
                process.Start();
                process.WaitForExit();//同步等待 CMD 命令执行完退出进程再继续执行(否则不刷文件)
            }
            catch (Exception ex)
            {
                // Errors are only logged, so the caller cannot tell a failed start from a script
                // that finished.
                Console.WriteLine("Exception Occurred :{0},{1}", ex.Message, ex.StackTrace.ToString());
                LogService.Log(ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// RunbatTrans
        /// </summary>
        /// <param name="batRunFile"></param>
        /// <param name="hasWindow"></param>
        /// <param name="args"></param>
        public static void RunbatTrans(string batRunFile, bool hasWindow, string args)
        {
            Process process = null;
            try
            {
                process = new Process();

                // The script's own folder is the working directory, so relative paths inside the
                // script resolve against that folder.
                ProcessStartInfo info = new ProcessStartInfo(batRunFile, string.Join(" ", args))
                {
                    CreateNoWindow = false,
                    UseShellExecute = false,
                    RedirectStandardError = true,
                    RedirectStandardInput = true,
                    RedirectStandardOutput = true,
                    WorkingDirectory = System.IO.Path.GetDirectoryName(batRunFile)
                };
                process = Process.Start(info);
                // stdin is closed and stdout and stderr are drained in the background, so the
                // script cannot wait for input or block on a full pipe.
                process.StandardInput.Close();
                process.BeginOutputReadLine();
                process.BeginErrorReadLine();
                process.WaitForExit();//同步等待 CMD 命令执行完退出进程再继续执行(否则不刷文件)
                process.Close();
            }
            catch (Exception ex)
            {
                Console.WriteLine("Exception Occurred :{0},{1}", ex.Message, ex.StackTrace.ToString());
                LogService.Log(ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Runs an executable file (.exe), waits for it to exit and returns the exit code.
        /// </summary>
        /// <param name="batRunFile">Full path and name of the executable file.</param>
        /// <param name="args"></param>
        /// <param name="progressCallback"></param>
        public static int RunExeBatProcess(string batRunFile, string args, Action<int> progressCallback)
        {
            Process process = null;
            try
            {
                process = new Process();

                // All three streams are redirected and no window is requested. The progress
                // parsing below reads the redirected standard output.
                ProcessStartInfo info = new ProcessStartInfo(batRunFile, string.Join(" ", args))
                {
                    CreateNoWindow = true,
                    UseShellExecute = false,
                    RedirectStandardError = true,
                    RedirectStandardInput = true,
                    RedirectStandardOutput = true
                };
                process = Process.Start(info);
                // Process.Start returns null when no new process is started. That case returns 0
                // without waiting.
                if (process == null)
                    return 0;

                if (progressCallback != null)
                {
                    // These totals live in the closure, so they persist across output lines and
                    // each keeps the last value seen for its phase.
                    int uploadingProgress = 0;
                    int processingProgress = 0;
                    int downloadProgress = 0;
                    int progress = 0;

                    process.OutputDataReceived += delegate (object sender, DataReceivedEventArgs e)
                    {
                        if (string.IsNullOrEmpty(e.Data))
                            return;

                        Debug.WriteLine("OutputDataReceived: " + e.Data);
                        int parsed;

                        // The leading keyword is matched with case sensitivity. For "Processing
                        // 50%", the rest is " 50", and int.TryParse accepts the leading space.
                        if (e.Data.StartsWith("Uploading"))
                        {
                            string progressStr = e.Data.Substring("Uploading".Length).Replace("%", "");
                            // The text after the keyword must be a whole number and may end with
                            // "%"; anything else is ignored and the previous value is kept.
                            if (int.TryParse(progressStr, out parsed)) uploadingProgress = parsed;
                        }
                        else if (e.Data.StartsWith("Processing"))
                        {
                            string progressStr = e.Data.Substring("Processing".Length).Replace("%", "");
                            if (int.TryParse(progressStr, out parsed)) processingProgress = parsed;
                        }
                        else if (e.Data.StartsWith("Downloading"))
                        {
                            string progressStr = e.Data.Substring("Downloading".Length).Replace("%", "");
                            if (int.TryParse(progressStr, out parsed)) downloadProgress = parsed;
                        }

                        // The weights 20/60/20 add up to 100, e.g. upload 100, processing 50 and
                        // download 0 give 20 + 30 + 0 = 50. The cast truncates, so processing 33
                        // alone gives 19.8, which becomes 19.
                        int currProgress = (int)(uploadingProgress * 0.2 + processingProgress * 0.6 + downloadProgress * 0.2);
                        if (currProgress != progress)
                        {
                            progress = currProgress;
                            // Fires only when the truncated total changes, on the thread that
                            // raises OutputDataReceived rather than the caller's thread.
                            progressCallback?.Invoke(progress);
                        }
                    };

                    // Standard error text only goes to the debug output.
                    process.ErrorDataReceived += delegate (object sender, DataReceivedEventArgs e)
                    {
                        Debug.WriteLine("Error: " + e.Data);
                    };
                }

                // The redirected output is read with or without a callback, so the child cannot
                // block on a full pipe.
                process.BeginOutputReadLine();
                process.BeginErrorReadLine();
                // The no-argument WaitForExit blocks with no timeout and also waits for the
                // asynchronous output handlers to finish, so the last progress line is handled
                // before ExitCode is read.
                process.WaitForExit();

                // ExitCode must be read before Close, because Close releases the process
                // information.
                int exitCode = process.ExitCode;
                process.Close();

                return exitCode;
            }
            catch (Exception ex)
            {
                Console.WriteLine("Exception Occurred :{0},{1}", ex.Message, ex.StackTrace.ToString());
                LogService.Log(ex.Message, ex.StackTrace);

                // An exception returns -1, so callers can tell failure from success by the
                // return value.
                return -1;
            }
        }

        /// <summary>
        /// RunExe
        /// </summary>
        /// <param name="exeRunFile"></param>
        public static Process RunExe(string exeRunFile)
        {
            try
            {
                // Process.Start(string) can return null when no new process is started. An
                // exception is logged and also gives null.
                return Process.Start(exeRunFile);
            }
            catch (Exception ex)
            {
                LogService.Log(ex.Message, ex.StackTrace);
                return null;
            }
        }

        /// <summary>
        /// RunExe
        /// </summary>
        /// <param name="exeRunFile"></param>
        /// <param name="args"></param>
        public static void RunExe(string exeRunFile, string args)
        {
            try
            {
                ProcessStartInfo process = new ProcessStartInfo();
                process.FileName = exeRunFile;
                // Uses the executable's folder as the working directory. The method returns
                // without waiting and does not expose the started process; failures are only
                // logged.
                process.WorkingDirectory = Path.GetDirectoryName(exeRunFile);
                process.Arguments = args;
                Process.Start(process);
            }
            catch (Exception ex)
            {
                LogService.Log(ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// KillProcessByName
        /// </summary>
        /// <param name="processName"></param>
        public static void KillProcessByName(string processName)
        {
            // Kills every process of that name; as GetProcessesByName expects, the name has no
            // ".exe". Kill errors, such as denied access or a process that has already exited, are
            // ignored.
            Process[] processes = Process.GetProcessesByName(processName);
            if (processes != null && processes.Length > 0)
            {
                foreach (Process process in processes)
                {
                    try
                    {
                        process.Kill();
                    }
                    catch (Exception)
                    {
                    }
                }
            }

            //当前5开头3.4的Tomcat进程会启动一个子进程，需再杀掉一次
            processes = Process.GetProcessesByName(processName);
            // Kill does not wait for the process to end, and there is no pause between the two
            // passes. This lookup catches same-named processes that appeared after the first pass.
            if (processes != null && processes.Length > 0)
            {
                foreach (Process process in processes)
                {
                    try
                    {
                        process.Kill();
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }


        #region Revit

        /// <summary>
        /// GetRevitHomePath
        /// </summary>
        /// <returns></returns>
        public static string GetRevitHomePath()
        {
            // The folder is machine-wide under CommonApplicationData (C:\ProgramData on typical
            // Windows installs), not per user, so every account shares it.
            string homePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                            "RenreVia", "RenreVia.BimEngine.Revit");

            return  homePath;
        }


        /// <summary>
        /// GetShareHomePath
        /// </summary>
        /// <returns></returns>
        public static string GetShareHomePath()
        {
            // Root folder for the shared Tools and CLI executables built by the getters below.
            string homePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                            "RenreVia", "Share");

            return homePath;
        }
        
        
        /// <summary>
        /// GetRevitToolsPath
        /// </summary>
        /// <returns></returns>
        public static string GetRevitToolsPath()
        {
            // Returns the same folder as GetNavisworkToolsPath.
            string homePath = Path.Combine(GetShareHomePath(), "Tools");

            return homePath;
        }

        /// <summary>
        /// GetRevitCreateThumbnail
        /// </summary>
        /// <returns></returns>
        public static string GetRevitCreateThumbnailToolsPath()
        {
            // The Revit and Navisworks tool paths are the same shared files under
            // CommonApplicationData\RenreVia\Share.
            string homePath = Path.Combine(GetShareHomePath(), "Tools", "CreateThumbnail", "CreateThumbnailCLI.exe");
            return homePath;
        }

        /// <summary>
        /// GetRevitCreatePropDbToolsPath
        /// </summary>
        /// <returns></returns>
        public static string GetRevitCreatePropDbToolsPath()
        {
            // Returns the same path as GetNavisworkCreatePropDbToolsPath.
            string homePath = Path.Combine(GetShareHomePath(), "Tools", "CreatePropDb", "CreatePropDbCLI.exe");
            return homePath;
        }

        /// <summary>
        /// GetForgeEngineRvtCLIPath
        /// </summary>
        /// <returns></returns>
        public static string GetForgeEngineRvtCLIPath()
        {
            // This CLI sits under the shared folder, while GetForgeEngineNwCLIPath uses the
            // Navisworks home folder.
            string homePath = Path.Combine(GetShareHomePath(), "CLI", "ForgeEngineRvtCLI.exe");
            return homePath;
        }

        /// <summary>
        /// GetCreateLeafletCLIToolsPath
        /// </summary>
        /// <returns></returns>
        public static string GetCreateLeafletCLIToolsPath()
        {
            string homePath = Path.Combine(GetShareHomePath(), "Tools","CreateLeaflet", "CreateLeafletCLI.exe");
            return homePath;
        }
        #endregion Revit

        #region Navisworks

        /// <summary>
        /// GetNavisworkHomePath
        /// </summary>
        /// <returns></returns>
        public static string GetNavisworkHomePath()
        {
            // Sits next to the folder from GetRevitHomePath, under the same parent directory.
            string homePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                            "RenreVia", "RenreVia.BimEngine.Navisworks");

            return homePath;
        }

        /// <summary>
        /// GetNavisworkToolsPath
        /// </summary>
        /// <returns></returns>
        public static string GetNavisworkToolsPath()
        {
            // Returns the same Share\Tools folder as the Revit getters.
            string homePath = Path.Combine(GetShareHomePath(), "Tools");

            return homePath;
        }

        /// <summary>
        /// GetNavisworkCreateThumbnailToolsPath
        /// </summary>
        /// <returns></returns>
        public static string GetNavisworkCreateThumbnailToolsPath()
        {
            string homePath = Path.Combine(GetShareHomePath(), "Tools", "CreateThumbnail", "CreateThumbnailCLI.exe");
            return homePath;
        }

        /// <summary>
        /// GetNavisworkCreatePropDbToolsPath
        /// </summary>
        /// <returns></returns>
        public static string GetNavisworkCreatePropDbToolsPath()
        {
            string homePath = Path.Combine(GetShareHomePath(), "Tools", "CreatePropDb", "CreatePropDbCLI.exe");
            return homePath;
        }

        /// <summary>
        /// GetForgeEngineNwCLIPath
        /// </summary>
        /// <returns></returns>
        public static string GetForgeEngineNwCLIPath()
        {
            // Built under the Navisworks home folder rather than the shared folder.
            string homePath = Path.Combine(GetNavisworkHomePath(), "CLI", "ForgeEngineNwCLI.exe");
            return homePath;
        }
        #endregion Navisworks
    }
}
