/*
 * Runs MoveModelService.Start once on a background thread. There is no loop, so the thread ends
 * when Start returns or throws. StopTask stops the service before aborting the thread, and it
 * stops the service whether or not a thread exists.
 */
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Service;
using System;
using System.Threading.Tasks;

namespace ZenlaVia.Core.Task
{
    public class MoveModelTask : BaseTask
    {
        private static MoveModelTask instance;
        public static MoveModelTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new MoveModelTask();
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

            // A restart therefore stops the running service and then launches Start again on a new
            // thread.
            InitBackgroundTask();

        }

        public void StopTask()
        {
            // Called ahead of the null check, so every StopTask, including the one at the start of
            // StartTask, stops the service first.
            MoveModelService.Instance.Stop(true);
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
                }
                catch (Exception ex)
                {
                    // Exceptions from Start are logged and the thread ends; nothing retries.
                    LogService.Log(ex.Message, ex.StackTrace);
                }
            });
            backgroundTask.IsBackground = true;
            //  start the thread
            backgroundTask.Start();
        }

        public void RunTask()
        {
            MoveModelService.Instance.Start();
        }
    }
}
