/*
 * Tests the model download path. The first test seeds the stub server with a project, two models
 * and their files, and queues only model 7 in DownLoadModelQueue. It then runs
 * ProjecModelService.Start twice. The first run must fetch model 7 alone and write a state file
 * whose text does not show the file names. The second run must complete a truncated file and leave
 * the state at two downloaded files. The second test calls HttpUtil.DownloadFile against a bare
 * HttpListener that answers with the full body, ignoring any range.
 */
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Xunit;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Model.Down;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests.Jobs
{
    [Collection("Jobs")]
    public class DownloadJobTests
    {
        readonly JobsFixture server;
        public DownloadJobTests(JobsFixture server) { this.server = server; }

        [Fact]
        public void Start_downloads_the_queued_model_resumably_and_keeps_its_state_encrypted()
        {
            server.Put("projects.json", new[] { new { id = 1, name = "Tower", users = new[] { 1 } } });
            server.Put("lvms.json", new[] { new { id = 7, name = "Arch", project = 1, modelVersion = 2, url = "m7/3d.svf" }, new { id = 9, name = "Not queued", project = 1, modelVersion = 1, url = "m9/3d.svf" } });
            server.Put("files/models/m7/3d.svf", "svf of model 7");
            server.Put("files/models/m7/sub/0.pf", "properties of model 7");
            server.Put("files/models/m9/3d.svf", "svf of model 9");
            string models = server.Start("1");
            AppData.MyInfo = new UserDto { id = 1, loginid = "alice" };
            // Points the download state at a fresh temp folder, so this run starts without state
            // files left by earlier runs.
            ProjecModelService.DownStateFilePath = JobsFixture.TempDir("state") + "/";
            // Clearing the queue and adding "7" leaves model 7 as the only queued id, which is why
            // model 9 is never fetched.
            DownLoadModelQueue.Instance.BdipQueue = null;
            DownLoadModelQueue.Instance.AddBdipQueue("7");
            var service = ProjecModelService.Instance;
            // Null drops any model list left by an earlier test, so Start works from the models
            // seeded here.
            service.ModelVersionList = null;

            service.Start();
            Assert.Equal("properties of model 7", File.ReadAllText(Path.Combine(models, "m7/sub/0.pf")));
            Assert.False(File.Exists(Path.Combine(models, "m9/3d.svf")));
            // The file name must not appear in the state file's text, which is how the test checks
            // that the state is kept encrypted.
            Assert.DoesNotContain("3d.svf", File.ReadAllText(ProjecModelService.CurrentUserDownStateFilePath));

            // a cut-off file is completed from where it stopped; whole files stay as they are
            File.WriteAllText(Path.Combine(models, "m7/sub/0.pf"), "properties");
            // The truncated 0.pf holds the first 10 characters of its 21-character content; the
            // second run must complete it to the full text and leave 3d.svf as it was.
            service.Start();
            Assert.Equal("properties of model 7", File.ReadAllText(Path.Combine(models, "m7/sub/0.pf")));
            Assert.Equal("svf of model 7", File.ReadAllText(Path.Combine(models, "m7/3d.svf")));
            // State keys join model id and version with an underscore: model 7 at modelVersion 2
            // gives "7_2".
            var state = service.ModelDownStateList["7_2"];
            Assert.Equal(ConstantDefine.DownloadState.下载成功, state.DownState);
            // Two counts both files of model 7, 3d.svf and sub/0.pf.
            Assert.Equal(2, state.FileDownCount);
        }

        [Fact]
        public void A_server_that_ignores_the_range_sends_the_whole_file_which_replaces_the_cut_off_one()
        {
            // Port 0 lets the OS pick a free port; the probe is stopped again so HttpListener can
            // bind that port.
            var free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            string url = "http://127.0.0.1:" + ((IPEndPoint)free.LocalEndpoint).Port + "/";
            free.Stop();
            using (var listener = new HttpListener())
            {
                listener.Prefixes.Add(url);
                listener.Start();
                // One request is accepted; the callback sends the full 21-byte body without range
                // headers, like a server that ignores Range.
                listener.BeginGetContext(r =>
                {
                    var res = listener.EndGetContext(r).Response;
                    byte[] body = Encoding.UTF8.GetBytes("properties of model 7");
                    res.OutputStream.Write(body, 0, body.Length);
                    res.Close();
                }, null);
                string file = Path.Combine(JobsFixture.TempDir("range"), "0.pf");
                // A 10-character partial file is left in place; appending the full body to it
                // would give 31 characters, so the assert below shows it was replaced.
                File.WriteAllText(file, "properties");

                Assert.True(HttpUtil.DownloadFile(url + "0.pf", file, false));
                Assert.Equal("properties of model 7", File.ReadAllText(file));
            }
        }
    }
}
