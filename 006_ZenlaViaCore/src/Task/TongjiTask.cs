/*
 * Starts and stops TongjiService directly on the calling thread. StartTask and StopTask go
 * straight to the service and do not touch backgroundTask.
 */
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Service;
using System;
using System.Threading.Tasks;

namespace ZenlaVia.Core.Task
{
    public class TongjiTask : BaseTask
    {
        private static TongjiTask instance;
        public static TongjiTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new TongjiTask();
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
            // Runs synchronously, so any exception from StartTongji reaches the caller without
            // being logged here.
            RunTask();
        }
        public void StopTask()
        {
            TongjiService.Instance.StopTongji();
        }

        /// <summary>
        /// The only path that uses the thread field: it runs RunTask once in the background, logs
        /// any exception and ends, and StopTask never aborts it.
        /// </summary>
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
                    LogService.Log(ex.Message, ex.StackTrace);
                }
            });
            backgroundTask.IsBackground = true;
            //  start the thread
            backgroundTask.Start();
        }

        public void RunTask()
        {
            TongjiService.Instance.StartTongji();
        }
    }
}
