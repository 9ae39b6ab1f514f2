/*
 * Keeps a local nginx server running on a port picked from a small range, rechecking on a
 * background thread. When nginx is not running, each pass picks the first free port in 16888–16897
 * and writes it to nginx.conf and the AppData port fields. It then stops nginx, calls
 * SystemUtil.StopProcess with that port and starts nginx again. StopTask ends both the loop thread
 * and nginx, and ToggleTask switches between the two using NginxService.Running.
 */
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Utils;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.NetworkInformation;
using System.Text.RegularExpressions;

namespace ZenlaVia.Core.Task
{
    public class BackgroundTask : BaseTask
    {
        private static BackgroundTask instance;
        public static BackgroundTask Instance
        {
            get
            {
                if (instance == null)
                    instance = new BackgroundTask();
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
            try
            {
                if (backgroundTask != null)
                {
                    backgroundTask.Abort();
                }

                // nginx is stopped whether or not a loop thread exists; an exception from Abort
                // skips this call because both share one try.
                NginxService.Instance.StopNginx();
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

        public void ToggleTask()
        {
            // The choice follows nginx's state, not whether the loop thread is alive.
            if (NginxService.Instance.Running)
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
                        // 120 * 1000 ms gives a pass every two minutes, and each pass restarts
                        // nginx.
                        System.Threading.Thread.Sleep(120 * 1000); // 动态检测本地服务是否正常了
                        RunTask();
                    }
                }
                catch (Exception ex)
                {
                    // An exception from any pass ends the loop; only StartTask or ToggleTask
                    // creates a new one.
                    LogService.Log(ex.Message, ex.StackTrace);
                }
            });
            backgroundTask.IsBackground = true;
            //  start the thread
            backgroundTask.Start();
        }


        public void RunTask()
        {
            // The check result does not change the path: both branches call RunTask(true), so
            // every pass stops nginx, calls KillAllPorts and starts nginx again.
            ResultEntity ret = BdipApi.CheckLocalServerUrl();
            if (!ret.ReadIsOk())
            {
                RunTask(true);
            }
            else
            {
                RunTask(true);
            }
        }
        public void KillAllPorts()
        {
            // RunTask(bool) updates AppData.LocalServerPort before calling this, so it targets the
            // newly chosen port when one was found.
            SystemUtil.StopProcess(AppData.LocalServerPort);
        }

        public void RunTask(bool killPort)
        {
            // The port is chosen and written to nginx.conf before nginx starts, so the restart
            // picks it up. While nginx is running, or with no free port, the config and
            // AppData.serverPort keep their previous values.
            int firstAvailablePort = NginxService.Instance.Running ? -1 : GetFirstAvailablePort();
            // -1 means either that nginx is running or that all ten candidate ports are taken.
            if (firstAvailablePort != -1)
            {
                updateNginxPort(firstAvailablePort);
                AppData.serverPort = firstAvailablePort.ToString();
                AppData.LocalServerPort = firstAvailablePort;
            }


            // With killPort, the stop–kill–start order frees the port before nginx binds it again;
            // without it, StartNginx is called alone.
            if (killPort)
            {

                NginxService.Instance.StopNginx();
                KillAllPorts();
                NginxService.Instance.StartNginx();

            }
            else
            {

                NginxService.Instance.StartNginx();

            }

        }
        public void updateNginxPort(int port)
        {
            string LocalModelFullPath = AppData.LocalModelFullPath;
            // Builds the config path from the part of LocalModelFullPath before the first "html":
            // "nginx\html\index" gives "nginx\conf\nginx.conf". Path.Combine roots a relative
            // result in the application base directory and leaves an absolute one unchanged. With
            // no "html" in the path, Substring throws.
            string path = LocalModelFullPath.Substring(0, LocalModelFullPath.IndexOf("html")) + "conf\\nginx.conf";
            path = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, path);
            if (File.Exists(path))
            {
                string conf = File.ReadAllText(path);
                //替换 listen       xxx
                int index = conf.IndexOf("168");
                string oldPort = conf.Substring(index, 5);
                conf = Regex.Replace(conf, "listen       " + oldPort, "listen       " + port);
                File.WriteAllText(path, conf);
            }
        }
        /// <summary>  
        /// 返回第一个可用的端口号
        /// </summary>  
        /// <returns></returns>  
        public static int GetFirstAvailablePort()
        {
            int MAX_PORT = 16898;
            int PORT_NUMBER_MIN = 16888;

            // The upper bound is exclusive, so the candidates are 16888 through 16897; the lowest
            // free one wins, and -1 means none is free.
            for (int port = PORT_NUMBER_MIN; port < MAX_PORT; port++)
            {
                if (PortIsAvailable(port))
                {
                    return port;
                }
            }

            return -1;
        }
        /// <summary>  
        /// 检查端口是不是可用  
        /// </summary>  
        /// <param name="port">端口号</param>  
        /// <returns></returns>  
        public static bool PortIsAvailable(int port)
        {
            bool isAvailable = true;

            // The listener list is fetched again for each candidate, so a scan of ten ports can
            // take up to ten snapshots.
            System.Collections.IList ports = PortIsUsed();

            foreach (int p in ports)
            {
                if (p == port)
                {
                    isAvailable = false; break;
                }
            }

            return isAvailable;
        }

        /// <summary>  
        /// 返回操作系统已使用的端口号  
        /// </summary>  
        /// <returns></returns>  
        public static System.Collections.IList PortIsUsed()
        {
            //获取本地计算机的网络连接和通信统计数据的信息  
            IPGlobalProperties ipGlobalProperties = IPGlobalProperties.GetIPGlobalProperties();

            //返回本地计算机上的 TCP 监听程序的信息  
            System.Net.IPEndPoint[] ipsTCP = ipGlobalProperties.GetActiveTcpListeners();

            // Only TCP listening endpoints are collected, so UDP ports and outgoing connections do
            // not count.
            System.Collections.IList allPorts = new System.Collections.ArrayList();

            foreach (System.Net.IPEndPoint ep in ipsTCP)
            {
                allPorts.Add(ep.Port);
            }

            return allPorts;
        }
    }
}
