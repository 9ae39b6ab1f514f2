/*
 * Repeats ModelTransService.Start on a background thread, once immediately and then after each
 * 120-second sleep. StartTask replaces any existing thread, StopTask aborts it and then stops the
 * service, and ToggleTask uses ModelTransService.Running to choose between them.
 */
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Service.Trans;
using System;
using System.Threading.Tasks;

namespace ZenlaVia.Core.Task.Trans
{
    public class ModelTransTask : BaseTask
    {
        private static ModelTransTask instance;
        public static ModelTransTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new ModelTransTask();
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

                    // Skipped when Abort throws, because it shares the try; the finally still
                    // clears the field.
                    ModelTransService.Instance.Stop(true);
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
            // When the service runs but no thread is stored, StopTask changes nothing, so the
            // toggle has no visible effect.
            if (ModelTransService.Instance.Running)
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

                        // The loop has no exit condition; only an abort or an exception from Start
                        // ends it, and either one is logged below.
                        RunTask();
                    }
                }
                catch (Exception ex)
                {
                    LogService.Log(ex.Message, ex.StackTrace);
                }
            });
            // As a background thread, it does not block process exit.
            backgroundTask.IsBackground = true;
            //  start the thread
            backgroundTask.Start();
        }


        public void RunTask()
        {
            ModelTransService.Instance.Start();
        }
    }
}
