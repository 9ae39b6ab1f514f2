/*
 * Runs a single LocalHttpServerService.Restart on a background STA thread and stops the service on
 * request. The thread does not loop: it ends once Restart returns or throws. StopTask aborts that
 * thread if there is one and always calls Stop(true) on the service. ToggleTask picks start or
 * stop from the service's Running flag.
 */
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Service;
using System;
using System.Threading.Tasks;

namespace ZenlaVia.Core.Task
{
    public class LocalHttpServerTask : BaseTask
    {
        private static LocalHttpServerTask instance;
        public static LocalHttpServerTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new LocalHttpServerTask();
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

                    // Stop(true) can run twice in one StopTask call: here after a successful
                    // Abort, and again below.
                    LocalHttpServerService.Instance.Stop(true);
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

            // Placed outside the null check, so the service is stopped even when no thread was
            // ever created.
            LocalHttpServerService.Instance.Stop(true);
        }

        public void ToggleTask()
        {
            if (LocalHttpServerService.Instance.Running)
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
                    RunLocalHttp();
                }
                catch (Exception ex)
                {
                    LogService.Log(ex.Message, ex.StackTrace);
                }
            });
            // Must be set before Start, because setting the apartment state on a started thread
            // throws.
            backgroundTask.SetApartmentState(System.Threading.ApartmentState.STA);
            backgroundTask.IsBackground = true;
            //  start the thread
            backgroundTask.Start();
        }


        public void RunLocalHttp()
        {
            LocalHttpServerService.Instance.Restart();
        }
    }
}
