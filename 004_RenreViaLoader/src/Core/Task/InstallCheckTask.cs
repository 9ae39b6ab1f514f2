/*
 * Polls every two seconds on a timer for processes that would hold files in the install directory.
 * Each result is published both in AppData.CheckProcessData and as an install_check_done event.
 * The first listed name found wins, and the message names it. StartTask can be called again at any
 * time, because it disposes the old timer before creating a new one.
 */
using RenreViaLoader.Core.Commons;
using RenreViaLoader.Core.Model;
using System;
using System.Diagnostics;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Service;

namespace RenreViaLoader.Core.Task
{
    /// <summary>
    /// 定时检查 RenreVia 及引擎程序是否在运行（运行中不能安装、卸载）
    /// </summary>
    public class InstallCheckTask
    {
        private static InstallCheckTask instance;
        public static InstallCheckTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new InstallCheckTask();
                return instance;
            }
        }

        //会占用安装目录文件的程序
        public static string[] CheckProcessNames = { "RenreVia", "ForgeEngineRvtCLI", "ForgeEngineNwCLI", "nginx" };

        private System.Threading.Timer backgroundTask;

        public void StartTask()
        {
            StopTask();
            // A due time of 0 runs the first check at once. System.Threading.Timer callbacks run
            // on thread-pool threads, so event listeners are not called on the UI thread.
            backgroundTask = new System.Threading.Timer(delegate (object state) { RunTask(); }, null, 0, 2000);
        }

        public void StopTask()
        {
            if (backgroundTask != null)
            {
                backgroundTask.Dispose();
                backgroundTask = null;
            }
        }

        public void RunTask()
        {
            try
            {
                EventBusService.Instance.OnClickMouseInvoke("install_check_start", null, this, null);
                // A fresh entity each run: when nothing is running, HasExe stays false and
                // ErrorMsg null.
                CheckProcessEntity cpe = new CheckProcessEntity();
                foreach (var name in CheckProcessNames)
                {
                    if (Process.GetProcessesByName(name).Length > 0)
                    {
                        cpe.HasExe = true;
                        cpe.ErrorMsg = "请先关闭正在运行的 " + name + " 程序";
                        break;
                    }
                }
                // Replaces the shared reference, so readers never see a half-filled result.
                AppData.CheckProcessData = cpe;
                EventBusService.Instance.OnClickMouseInvoke("install_check_done", cpe, this, null);
            }
            catch (Exception ex)
            {
                // Failures are logged and the next tick tries again.
                LogService.Log(ex.Message);
            }
        }
    }
}
