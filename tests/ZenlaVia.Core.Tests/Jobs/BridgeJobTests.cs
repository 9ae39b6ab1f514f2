/*
 * Drives the local HTTP bridge that LocalHttpServerTask starts: it sends GET requests to
 * AppData.LocalHttpServerUrlPrex, checks the JSON codes that come back, and checks the events
 * raised on EventBusService and LocalHttpServerService. The first test points the core at the stub
 * server with JobsFixture.Start and lays out a model folder. It then subscribes its handlers,
 * starts the task and waits for Running. Finally it probes the answers before and after
 * AppData.MyInfo is set. The second test feeds a browser start URL to AutomaticLoginRunning and
 * expects exactly one login event. Handlers are detached in finally blocks because the service
 * Instance objects outlive each test.
 */
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using Newtonsoft.Json.Linq;
using Xunit;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Model.Extract;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Task;

namespace ZenlaVia.Core.Tests.Jobs
{
    /// <summary>
    /// Shares one JobsFixture with the other Jobs classes; xUnit does not run classes of one
    /// collection in parallel, which matters because AppData and the service instances are static.
    /// </summary>
    [Collection("Jobs")]
    public class BridgeJobTests
    {
        readonly JobsFixture server;
        public BridgeJobTests(JobsFixture server) { this.server = server; }

        static JObject Get(string query)
        {
            // Each call opens a new UTF-8 WebClient and parses the whole body as one JSON object,
            // so an answer that is not JSON fails the test with a parse error.
            using (var wc = new WebClient { Encoding = System.Text.Encoding.UTF8 })
                return JObject.Parse(wc.DownloadString(AppData.LocalHttpServerUrlPrex + query));
        }

        [Fact]
        public void Each_request_to_the_local_bridge_gets_its_own_answer_before_and_after_login()
        {
            string models = server.Start("1");
            Directory.CreateDirectory(Path.Combine(models, "m7", "sub"));
            File.WriteAllText(Path.Combine(models, "m7", "3d.svf"), "svf");
            File.WriteAllText(Path.Combine(models, "m7", "sub", "0.pf"), "pf");
            var events = new List<object>();
            // The bus handler records the payload when there is one, else the code, which is how
            // the ExtractModelInfo payload is later picked out among the string codes.
            EventBusService.OnClickMouseDelegate onBus = (code, data, sender, e) => events.Add(data ?? code);
            BaseService.OnClickMouseDelegate onPopup = (code, data, sender, e) => events.Add(code);
            BaseService.OnClickMouseDelegateForLogin onLogin = (code, data, sender, e, user, password, command, bdipCode) => events.Add(code + ":" + user);
            EventBusService.Instance.OnClickMouse += onBus;
            LocalHttpServerService.Instance.OnClickMouse += onPopup;
            LocalHttpServerService.Instance.OnClickMouseForLogin += onLogin;
            LocalHttpServerTask.Instance.StartTask();
            try
            {
                // Polls up to 50 times at 100 ms, about 5 s, for the listener to report Running;
                // the extra 300 ms gives it a moment before the first request.
                for (int i = 0; i < 50 && !LocalHttpServerService.Instance.Running; i++) Thread.Sleep(100);
                Thread.Sleep(300);
                // Base query for the extract check; each later assert changes one parameter to
                // single out one answer code.
                string check = "?modelName=Arch&command=extractModeCheck&fromCode=P1&modelPath=m7/3d.svf&projectId=1&modelId=7&userid=1";

                // These run while AppData.MyInfo is still null, as Start leaves it, which is why
                // the same check answers 203 here and 200 after the user is set.
                Assert.Equal(2, (int)Get("?path=m7")["code"]);
                Assert.Equal(203, (int)Get(check)["code"]);
                Assert.Equal("true", (string)Get("?command=serverPort&modelUrl=m7")["exists"]);

                AppData.MyInfo = new UserDto { id = 1, loginid = "alice" };
                // With the user set, each variant changes one field: an empty modelName gives 201,
                // another fromCode 202, another userid 203, and 2d.svf, which was never written to
                // disk, gives 204.
                Assert.Equal(200, (int)Get(check)["code"]);
                Assert.Equal(201, (int)Get(check.Replace("modelName=Arch", "modelName="))["code"]);
                Assert.Equal(202, (int)Get(check.Replace("fromCode=P1", "fromCode=P2"))["code"]);
                Assert.Equal(203, (int)Get(check.Replace("userid=1", "userid=2"))["code"]);
                Assert.Equal(204, (int)Get(check.Replace("3d.svf", "2d.svf"))["code"]);
                // extractModeGo with dbids is the request that raises the ExtractModelInfo event
                // checked below, whose Dbids keeps the string "3,4" as sent.
                Assert.Equal(200, (int)Get(check.Replace("extractModeCheck", "extractModeGo") + "&dbids=3,4")["code"]);
                // The popup answers with the bdipCode as data; together with changeService it must
                // raise the login event, recorded by onLogin as code:user, and the plain
                // command_popup code asserted below.
                var popup = Get("?command=popup&username=alice&password=secret&bdipCode=P1");
                Assert.Equal("P1", (string)popup["data"]);
                Get("?command=changeService");

                var extract = Assert.IsType<ExtractModelInfo>(events.Find(x => x is ExtractModelInfo));
                Assert.Equal("3,4", extract.Dbids);
                Assert.Equal("Arch", extract.ModelName);
                Assert.Contains("command_popup_login:alice", events);
                Assert.Contains("command_popup", events);
            }
            finally
            {
                // Runs even after a failed assert, so the next test in the collection finds the
                // bridge stopped and none of these handlers attached.
                LocalHttpServerTask.Instance.StopTask();
                EventBusService.Instance.OnClickMouse -= onBus;
                LocalHttpServerService.Instance.OnClickMouse -= onPopup;
                LocalHttpServerService.Instance.OnClickMouseForLogin -= onLogin;
            }
        }

        /// <summary>
        /// Both URLs carry the same credentials; the second ends in a slash after fromCode, and the
        /// values in the single login must be the same either way.
        /// </summary>
        [Theory]
        [InlineData("RenreVia://?command=popup&username=carol&password=c4rol&bdipCode=BdipA&fromCode=BdipA")]
        [InlineData("RenreVia://?command=popup&username=carol&password=c4rol&bdipCode=BdipA&fromCode=BdipA/")]
        public void The_browser_start_argument_logs_in_through_the_popup(string url)
        {
            var logins = new List<string>();
            BaseService.OnClickMouseDelegateForLogin onLogin = (code, data, sender, e, user, password, command, bdipCode) =>
            {
                // The login can be raised on another thread, so every add and the final read take
                // the same lock.
                lock (logins) logins.Add(code + " " + user + " " + password + " " + bdipCode);
            };
            LocalHttpServerService.Instance.OnClickMouseForLogin += onLogin;
            try
            {
                // Stopping first means the login starts from a stopped bridge.
                LocalHttpServerService.Instance.Stop();
                LocalHttpServerService.Instance.AutomaticLoginRunning(url);
                // Waits up to about 5 s for Running to turn false again before the logins are
                // read.
                for (int i = 0; i < 50 && LocalHttpServerService.Instance.Running; i++) Thread.Sleep(100);
                lock (logins) Assert.Equal(new[] { "command_popup_login carol c4rol BdipA" }, logins);
            }
            finally
            {
                LocalHttpServerService.Instance.Stop();
                LocalHttpServerService.Instance.OnClickMouseForLogin -= onLogin;
            }
        }
    }
}
