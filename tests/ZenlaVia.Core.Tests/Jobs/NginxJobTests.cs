/*
 * Runs the nginx start-up of BackgroundTask against a copy of the shipped Nginx folder in a temp
 * program folder. LocalServerPort starts at 8000. One RunTask must choose a port from 16888 to
 * 16897, store it in AppData and write it into the listen line of nginx.conf. It must also serve a
 * model file from the model folder. A second RunTask must keep that port and still serve the file.
 */
using System;
using System.IO;
using System.Net;
using Xunit;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Task;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests.Jobs
{
    public class NginxJobTests
    {
        [Fact]
        public void Nginx_is_moved_to_a_free_port_where_the_probe_and_the_model_folder_answer()
        {
            using (var program = new TempFolder())
            {
                // the Nginx folder as the program ships it (ZenlaVia.Core's content), installed in the program folder
                string shipped = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Nginx");
                foreach (string f in Directory.GetFiles(shipped, "*", SearchOption.AllDirectories))
                {
                    // TrimEnd leaves the kept remainder starting with a separator, so each file
                    // lands at the same relative place under the temp folder, for example
                    // Nginx/conf/nginx.conf.
                    string to = program.Path + f.Substring(AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/').Length);
                    Directory.CreateDirectory(Path.GetDirectoryName(to));
                    File.Copy(f, to);
                }
                WpfApplicationHelper.ApplicationPath = program.Path;
                // The model folder is set inside nginx's html tree, which is why a file written
                // there is served under /filebim/wendang/.
                AppData.LocalModelFullPath = Path.Combine(program.Path, "Nginx", "html", "filebim", "wendang");
                program.File("Nginx/html/filebim/wendang/m1/3d.svf", "model m1");
                // 8000 lies outside 16888 to 16897, so the range assert shows that RunTask set a
                // new port.
                AppData.LocalServerPort = 8000;
                try
                {
                    BackgroundTask.Instance.RunTask();

                    int port = AppData.LocalServerPort;
                    Assert.InRange(port, 16888, 16897);
                    Assert.Equal(port.ToString(), AppData.serverPort);
                    Assert.Contains("listen       " + port + ";", File.ReadAllText(Path.Combine(program.Path, "Nginx", "conf", "nginx.conf")));
                    // The probe must report success against the chosen port, not only the direct
                    // download below.
                    Assert.True(BdipApi.CheckLocalServerUrl().ReadIsOk());
                    using (var wc = new WebClient())
                        Assert.Equal("model m1", wc.DownloadString("http://127.0.0.1:" + port + "/filebim/wendang/m1/3d.svf"));

                    // the periodic run restarts nginx on the port it already holds
                    BackgroundTask.Instance.RunTask();
                    Assert.Equal(port, AppData.LocalServerPort);
                    using (var wc = new WebClient())
                        Assert.Equal("model m1", wc.DownloadString("http://127.0.0.1:" + port + "/filebim/wendang/m1/3d.svf"));
                }
                finally
                {
                    BackgroundTask.Instance.StopTask();
                }
            }
        }
    }
}
