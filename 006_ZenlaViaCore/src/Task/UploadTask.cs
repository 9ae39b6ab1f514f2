/*
 * Calls ModelFileUploadService.Restart immediately and then every 30 seconds on a background STA
 * thread. StartTask aborts any previous thread first. StopTask aborts the thread and stops the
 * service, and ToggleTask chooses by the service's Running flag.
 */
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Service;
using System;
using System.Threading.Tasks;

namespace ZenlaVia.Core.Task
{
    public class UploadTask : BaseTask
    {
        private static UploadTask instance;
        public static UploadTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new UploadTask();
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

                    ModelFileUploadService.Instance.Stop(true);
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
            // Outside the null check, so the service is stopped even with no thread, and twice
            // after a successful abort.
            ModelFileUploadService.Instance.Stop(true);
        }

        public void ToggleTask()
        {
            if (ModelFileUploadService.Instance.Running)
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
                        System.Threading.Thread.Sleep(30 * 1000); // 30s

                        RunTask();
                    }
                }
                catch (Exception ex)
                {
                    // An exception here ends the loop, and nothing restarts it until StartTask is
                    // called.
                    LogService.Log(ex.Message, ex.StackTrace);
                }
            });
            // The apartment state has to be set before Start; changing it afterwards throws.
            backgroundTask.SetApartmentState(System.Threading.ApartmentState.STA);
            backgroundTask.IsBackground = true;
            //  start the thread
            backgroundTask.Start();
        }


        public void RunTask()
        {
            // Every pass, the first one included, calls Restart rather than Start, so the service
            // is restarted every 30 s for as long as the loop lives.
            ModelFileUploadService.Instance.Restart();
        }
    }
}
