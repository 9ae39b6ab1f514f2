/*
 * Sets up the same restartable background loop as the other tasks, calling RunTask at once and
 * then every 20 minutes. RunTask has an empty body, so each pass does nothing. StartTask aborts
 * any previous thread before creating a new one, and StopTask aborts the thread and forgets it.
 */
using ZenlaVia.Core.Log;
using System;
using System.Threading.Tasks;

namespace ZenlaVia.Core.Task
{
    public class LookTask : BaseTask
    {
        private static LookTask instance;
        public static LookTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new LookTask();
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
                }
                catch (Exception ex)
                {
                    LogService.Log(ex.Message, ex.StackTrace);
                }
                finally
                {
                    // Cleared in finally, so a failed Abort still lets StartTask create a new
                    // thread.
                    backgroundTask = null;
                }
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
                        System.Threading.Thread.Sleep(1200 * 1000); // 20分钟更新一次

                        RunTask();
                    }
                }
                catch (Exception ex)
                {
                    // The loop has no exit of its own; only an exception, such as the abort from
                    // StopTask, reaches this handler and ends it.
                    LogService.Log(ex.Message, ex.StackTrace);
                }
            });
            backgroundTask.IsBackground = true;
            //  start the thread
            backgroundTask.Start();
        }

        public void RunTask()
        {
        }
    }
}
