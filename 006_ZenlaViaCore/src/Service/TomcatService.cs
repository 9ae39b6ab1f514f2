/*
 * Launches a local Tomcat server shipped with the application. StartRun checks the configured
 * local port and, only when it is free, calls StartJavaw, which builds a command from the Java and
 * Tomcat folders under the application path and runs it; RunTomcat instead runs the run.bat script
 * there.
 */
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Utils;
using System;

namespace ZenlaVia.Core.Service
{
    public class TomcatService : BaseService
    {
        /// <summary>
        /// Lazily creates the shared instance on first read, without locking; the setter can
        /// replace it.
        /// </summary>
        public static TomcatService Instance
        {
            get
            {
                if (instance == null)
                    instance = new TomcatService();
                return instance;
            }
            set
            {
                instance = value;
            }
        }

        private static TomcatService instance = null;

        /// <summary>
        /// 配置本地Tomcat
        /// </summary>
        public bool ConfigTomcat(String bdipCode)
        {
            // Returns true whenever reading the server XML throws nothing; otherwise logs the
            // message and stack trace and returns false.
            try
            {
                string tomcatServerXmlPath = WpfApplicationHelper.ApplicationStartupInstallTomcatServerXml;
                string searchContent = "##webapps##";
                string serverXml = FileAccessHelper.ReaderTxtFile(tomcatServerXmlPath);
                return true;
            }
            catch (Exception ex)
            {
                LogService.Log(ex.Message, ex.StackTrace);
                return false;
            }
        }
        public void StartRun()
        {
            // A port already in use means nothing is launched.
            if (!SystemUtil.CheckPortInUse(AppData.LocalServerPort))
            {
                StartJavaw();
            }
        }
        public void RunTomcat()
        {
            string filePath = WpfApplicationHelper.ApplicationPath + "\\run.bat";
            SystemUtil.Runbat(filePath, false);
        }

        public CommandEntity StartJavaw()
        {
            string javapath = WpfApplicationHelper.ApplicationPath + "\\Java\\jdk1.7.0_72";
            string catalina_home = WpfApplicationHelper.ApplicationPath + "\\Tomcat";
            CommandEntity entity = StringUtil.BuildCommandEntity_Javaw(javapath, catalina_home);
            // Returning the entity lets callers see the command file and arguments that were run.
            SystemUtil.Runbat(entity.CommandFile, false, entity.CommandArgs);
            return entity;
        }

    }
}
