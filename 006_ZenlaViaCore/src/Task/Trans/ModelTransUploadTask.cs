/*
 * Keeps calling ModelTransUploadService.Start on one background thread, first at once and then
 * every 120 seconds, until it is aborted or an exception escapes. StartTask stops any current
 * thread before starting a new one. StopTask aborts the thread and stops the service, and
 * ToggleTask decides by the service's Running flag.
 */
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Service.Trans;
using System;
using System.Threading.Tasks;

namespace ZenlaVia.Core.Task.Trans
{
    public class ModelTransUploadTask : BaseTask
    {
        private static ModelTransUploadTask instance;
        public static ModelTransUploadTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new ModelTransUploadTask();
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

                    // Reached only when a thread was stored, so a StopTask with no thread never
                    // calls Stop(true).
                    ModelTransUploadService.Instance.Stop(true);
                }
                catch (Exception ex)
                {
                    LogService.Log(ex.Message, ex.StackTrace);
                }
                finally
                {
                    // Always cleared, even if Abort throws, so the next StartTask builds a new
                    // thread.
                    backgroundTask = null;
                }
            }
        }

        public void ToggleTask()
        {
            if (ModelTransUploadService.Instance.Running)
            {
                // Running comes from the service, not from this thread.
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
                    // Logging here is the only trace of a failed pass, and the loop does not
                    // resume afterwards.
                    LogService.Log(ex.Message, ex.StackTrace);
                }
            });
            backgroundTask.IsBackground = true;
            //  start the thread
            backgroundTask.Start();
        }


        public void RunTask()
        {
            ModelTransUploadService.Instance.Start();
        }
    }
}
