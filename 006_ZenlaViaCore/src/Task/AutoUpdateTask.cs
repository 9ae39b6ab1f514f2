/*
 * Periodically asks AutoUpdateService to update each application listed in the loaded
 * configuration, on one background thread. StartTask aborts any earlier thread before creating a
 * new one, so a restart never leaves two loops from this instance running. The loop runs RunTask
 * at once and then after every sleep until an exception or an abort ends it.
 */
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model.Conf;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Utils;
using System;
using System.Windows.Controls;
using System.Windows.Forms;

namespace ZenlaVia.Core.Task
{
    public class AutoUpdateTask : BaseTask
    {
        private static AutoUpdateTask instance;
        /// <summary>
        /// Created lazily on first read; assigning replaces the shared instance that later reads
        /// return.
        /// </summary>
        public static AutoUpdateTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new AutoUpdateTask();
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
            // Stopping first keeps the previous loop from running beside the new one.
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
                    // Cleared even when Abort throws, so the next StartTask always builds a fresh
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
                    // Any exception out of RunTask, including the abort from StopTask, lands here,
                    // and the loop then ends; updates stop until StartTask is called again.
                    LogService.Log(ex.Message, ex.StackTrace);
                }
            });
            // A background thread does not keep the process alive on exit.
            backgroundTask.IsBackground = true;
            //  start the thread
            backgroundTask.Start();
        }

        public void RunTask()
        {
            ConfigurationEntity config = ConfigurationService.Instance.LoadConfiguration(false);
            // A null configuration, or one with no items, makes the pass do nothing.
            if (config != null && config.Items.Count > 0)
            {
                foreach (string appName in config.Items.Keys)
                {
                    ConfigurationItemEntity item = config.Items[appName];
                    // One StartUpdate call per configured application, made one after another on
                    // this thread.
                    AutoUpdateService.Instance.StartUpdate(appName, item.AppVer1, item.AppVer2);
                }
            }
        }
    }
}
