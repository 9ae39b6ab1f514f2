/*
 * Starts, stops and reloads the bundled nginx by building command entities with StringUtil and
 * running them through SystemUtil.Runbat. StartRun launches nginx only when the local server port
 * is free. The Running flag is set to true on start and reload and to false on stop, whatever the
 * outcome of the commands.
 */
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Utils.Classes;
using System;

namespace ZenlaVia.Core.Service
{
    public class NginxService : BaseService
    {
        #region ... singleton ...

        /// <summary>
        /// Created lazily on the first get of Instance; the setter allows replacing the shared
        /// instance.
        /// </summary>
        private static NginxService instance;
        public static NginxService Instance
        {
            get
            {
                if (instance == null) instance = new NginxService();
                return instance;
            }
            set { instance = value; }
        }

        #endregion ///结束

        #region ... Property ...

        public bool Running { get; set; }
        #endregion ///结束

        /**
         * 配置tomcat
         */
        public bool ConfigTomcat(string bdipCode)
        {
            try
            {
                return true;
            }
            catch (Exception e)
            {
                Log.LogService.Log(e.Message, e.StackTrace);
                return false;
            }
        }

        public void StartRun()
        {
            //-检测本地服务端口是否已被占用
            if (!ZenlaVia.Core.Utils.SystemUtil.CheckPortInUse(AppData.LocalServerPort))
            {
                StartNginx();
            }
        }


        #region ... StartNginx ...
        public CommandEntity StartNginx()
        {
            // The flag is set before the command runs and is not reset if launching fails.
            this.Running = true;

            //执行Nginx的cmd命令
            string nginxPathName = WpfApplicationHelper.ApplicationNginxPathName;
            CommandEntity cmd = ZenlaVia.Core.Utils.StringUtil.BuildCommandEntity_Nginx_start(nginxPathName);
            ZenlaVia.Core.Utils.SystemUtil.Runbat(cmd.CommandFile, false, cmd.CommandArgs);

            return cmd;
        }
        #endregion ///结束

        #region ... StopNginx ...
        public CommandEntity StopNginx()
        {
            this.Running = false;
            //执行Nginx的cmd命令
            string nginxPathName = WpfApplicationHelper.ApplicationNginxPathName;
            CommandEntity cmd = ZenlaVia.Core.Utils.StringUtil.BuildCommandEntity_Nginx_stop(nginxPathName);
            ZenlaVia.Core.Utils.SystemUtil.Runbat(cmd.CommandFile, false, cmd.CommandArgs);
            //-强制关闭
            ZenlaVia.Core.Utils.SystemUtil.KillProcessByName("nginx");
            return cmd;
        }
        #endregion ///结束

        #region ... ReloadNginx ...
        public CommandEntity ReloadNginx()
        {
            //执行Nginx的cmd命令
            string nginxPathName = WpfApplicationHelper.ApplicationNginxPathName;
            CommandEntity cmd = ZenlaVia.Core.Utils.StringUtil.BuildCommandEntity_Nginx_reload(nginxPathName);
            ZenlaVia.Core.Utils.SystemUtil.Runbat(cmd.CommandFile, false, cmd.CommandArgs);
            // Sets Running to true after a reload even if it was false before.
            Running = true;
            return cmd;
        }
        #endregion ///结束
    }
}
