using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Newtonsoft.Json;
using Xunit;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.Conf;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests.Jobs
{
    [CollectionDefinition("Jobs")]
    public class JobsCollection : ICollectionFixture<JobsFixture> { }

    /// <summary>
    /// Runs stubs/BdipServer (built beside this repository) on 127.0.0.1:47613 with a temp data folder: the port
    /// the test App.config's settings point the version file and the date probe at (Mono reads app settings once).
    /// Start(apiKind) points the core at it the way CoreExample does: Step1_Init, on an empty configuration folder,
    /// fetches the platform configuration from the server and reads it into AppData.
    /// </summary>
    public class JobsFixture : IDisposable
    {
        public string Url, Data;
        readonly Process server;

        public JobsFixture()
        {
            MonoConfig.Keep();
            Data = TempDir("bdip");
            const int port = 47613;
            Url = "http://127.0.0.1:" + port + "/";
            string exe = FindStubExe("BdipServer");
            bool win = Environment.OSVersion.Platform == PlatformID.Win32NT;
            server = Process.Start(new ProcessStartInfo(win ? exe : "mono", (win ? "" : "\"" + exe + "\" ") + port + " \"" + Data + "\" --seed-user alice:secret")
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true });
            server.OutputDataReceived += (s, e) => { };
            server.ErrorDataReceived += (s, e) => { };
            server.BeginOutputReadLine();
            server.BeginErrorReadLine();
            for (int i = 0; ; i++)
            {
                try { using (var wc = new WebClient()) wc.DownloadString(Url); break; }
                catch (WebException) when (i < 100) { Thread.Sleep(100); }
            }
        }

        /// <summary>The newest build of stubs/name (name.exe), found from the test's folder up.</summary>
        public static string FindStubExe(string name)
        {
            for (var d = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory); d != null; d = d.Parent)
            {
                var bin = new DirectoryInfo(Path.Combine(d.FullName, "stubs", name, "bin"));
                if (bin.Exists)
                    return bin.GetFiles(name + ".exe", SearchOption.AllDirectories).OrderByDescending(f => f.LastWriteTime).First().FullName;
            }
            throw new FileNotFoundException("stubs/" + name + " is not built");
        }

        public static string TempDir(string name)
        {
            string d = Path.Combine(Path.GetTempPath(), name + "-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(d);
            return d;
        }

        /// <summary>Writes a data file of the server (JSON of the object, or the string itself).</summary>
        public void Put(string rel, object content)
        {
            string f = Path.Combine(Data, rel);
            Directory.CreateDirectory(Path.GetDirectoryName(f));
            File.WriteAllText(f, content as string ?? JsonConvert.SerializeObject(content));
        }

        /// <summary>
        /// The start as CoreExample runs it, for platform "P" + apiKind ("1" private, "2" cloud); returns the model folder.
        /// </summary>
        public string Start(string apiKind)
        {
            string code = "P" + apiKind, conf = TempDir("conf"), models = Path.Combine(conf, "models");
            Put("config/Index.conf", new ConfigurationEntity { Items = { [code] = new ConfigurationItemEntity { BdipCode = code, ApiKind = apiKind } } });
            Put("config/" + code + ".conf", new ConfigurationItemEntity
            {
                ApiKind = apiKind, BdipCode = code, BdipName = code, BdipModelServerUrl = Url + "filebim/", BdipServerUrl = Url + "bdip",
                BdipCloudServerUrl = Url.TrimEnd('/'), LocalModelFullPath = models, LocalHttpServerPort = FreePort(), AppVersion = "1.0"
            });
            AppData.MyInfo = null;
            AppData.BdipCode = null;
            AppData.LocalHttpServerUrlPrex = null;
            WpfApplicationHelper.ApplicationPath = conf;
            AppData.BdipConfigServerUrl = Url + "renrevia/";
            WpfApplicationHelper.Step1_Init(null);
            Assert.Equal(code, AppData.BdipCode);
            Assert.Equal(models, AppData.LocalModelFullPath);
            Assert.True(File.Exists(WpfApplicationHelper.GetApplicationConfPath(code)));
            return models;
        }

        public static int FreePort()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        public void Dispose()
        {
            try { server.Kill(); server.WaitForExit(5000); } catch (InvalidOperationException) { }
            try { Directory.Delete(Data, true); } catch (IOException) { }
        }
    }
}
