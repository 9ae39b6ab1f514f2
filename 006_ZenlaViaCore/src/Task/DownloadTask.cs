/*
 * Drives ProjecModelService.Start every 30 seconds on a background thread while the Running flag
 * stays true. The loop checks Running before each pass and again inside RunTask, and StopTask
 * clears it before aborting the thread and stopping the service. ToggleTask chooses between start
 * and stop by the service's Running state, not by this task's flag.
 */
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Service;
using System;
using System.Threading.Tasks;

namespace ZenlaVia.Core.Task
{
    public class DownloadTask : BaseTask
    {
        public static string values = "";
        public static string delStatus = "";
        public static string isHightLight = "false";

        private static DownloadTask instance;
        public static DownloadTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new DownloadTask();
                return instance;
            }
            set
            {
                instance = value;
            }
        }

        private System.Threading.Thread backgroundTask;

        /// <summary>
        /// Set true by the loop thread as it starts and false by StopTask; the loop condition and
        /// RunTask both read it.
        /// </summary>
        public bool Running { get; set; }

        public void StartTask()
        {
            StopTask();

            InitBackgroundTask();
        }

        public void StopTask()
        {
            if (backgroundTask != null)
            {
                try
                {
                    // Cleared before Abort, so the loop would not start another pass even if it
                    // kept running.
                    Running = false;
                    backgroundTask.Abort();

                    // Runs only when a loop thread existed; with no thread, StopTask leaves the
                    // service untouched.
                    ProjecModelService.Instance.Stop(true);
                }
                catch (Exception ex)
                {
                    LogService.Log(ex.Message, ex.StackTrace);
                }
                finally
                {
                    backgroundTask = null;
                }
            }
        }

        public void ToggleTask()
        {
            if (ProjecModelService.Instance.Running)
            {
                StopTask();
            }
            else
            {
                StartTask();
            }
        }

        public void InitBackgroundTask()
        {
            backgroundTask = new System.Threading.Thread(delegate (object state)
            {
                try
                {
                    Running = true;
                    while (Running)
                    {
                        RunTask();
                        // Here the sleep follows the pass, so the first Start happens right away
                        // and the flag is checked again 30 s after each pass.
                        System.Threading.Thread.Sleep(30 * 1000); // 30s
                    }
                }
                catch (Exception ex)
                {
                    LogService.Log(ex.Message, ex.StackTrace);
                }
            });
            backgroundTask.IsBackground = true;
            //  start the thread
            backgroundTask.Start();
        }


        public void RunTask()
        {
            if (Running)
            {
                ProjecModelService.Instance.Start();
            }
        }
    }
}
