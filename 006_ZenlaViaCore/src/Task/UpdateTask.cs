/*
 * Checks once, on a background thread, whether a newer online version exists. If so, it raises the
 * update_new_version event through AutoUpdateService with the online version data. There is no
 * loop: the thread ends after one check, and StartTask first aborts any check still in progress.
 */
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Service;
using System;
using System.Threading.Tasks;

namespace ZenlaVia.Core.Task
{
    public class UpdateTask : BaseTask
    {
        private static UpdateTask instance;
        public static UpdateTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new UpdateTask();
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
                    LogService.Log(ex.Message, ex.StackTrace);
                }
            });
            backgroundTask.IsBackground = true;
            //  start the thread
            backgroundTask.Start();
        }

        public void RunTask()
        {
            // Called before the flag is read, so the comparison below works from whatever this
            // refresh stores in AppData.
            AppData.RefreshOnlineEntity();
            if (AppData.IsLocalVersionEntityNew)
            {
                // Raised through AutoUpdateService rather than this task, so handlers attached to
                // this task do not receive it; sender and EventArgs are passed as null.
                AutoUpdateService.Instance.OnClickMouseInvoke("update_new_version", AppData.OnlineVersionEntity,null,null);
            }
        }
    }
}
