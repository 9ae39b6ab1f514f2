/*
 * Calls DownLoadTransSourceFileService.Start right away and then every 120 seconds on a background
 * thread. StartTask aborts any earlier thread before creating one, and StopTask aborts it and
 * stops the service. ToggleTask picks between them using the service's Running flag.
 */
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Service.Trans;
using System;
using System.Threading.Tasks;

namespace ZenlaVia.Core.Task.Trans
{
    public class DownLoadTransSourceFileTask : BaseTask
    {
        private static DownLoadTransSourceFileTask instance;
        public static DownLoadTransSourceFileTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new DownLoadTransSourceFileTask();
                return instance;
            }
            set
            {
                instance = value;
            }
        }

        private System.Threading.Thread backgroundTask;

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
                    backgroundTask.Abort();

                    // Stop(true) runs only when a loop thread existed and Abort did not throw;
                    // with no thread, the service is left as it is.
                    DownLoadTransSourceFileService.Instance.Stop(true);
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
            // The decision follows the service's state. If the service is running while no thread
            // is stored, StopTask is chosen and then does nothing.
            if (DownLoadTransSourceFileService.Instance.Running)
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
                    RunTask();

                    while (true)
                    {
                        System.Threading.Thread.Sleep(120 * 1000); // 120s

                        RunTask();
                    }
                }
                catch (Exception ex)
                {
                    // Any exception from Start ends the loop after logging; no further passes run
                    // until StartTask is called again.
                    LogService.Log(ex.Message, ex.StackTrace);
                }
            });
            backgroundTask.IsBackground = true;
            //  start the thread
            backgroundTask.Start();
        }


        public void RunTask()
        {
            DownLoadTransSourceFileService.Instance.Start();
        }
    }
}
