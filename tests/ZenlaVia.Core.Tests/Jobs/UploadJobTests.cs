/*
 * Creates an upload task through the API for a zipped model, lets ModelFileUploadService send it,
 * and checks the shared test server's record of the result. A 4 MB random file is zipped into the
 * models folder the fixture returns, and the block count is worked out the way the test expects
 * the service to split it. The service's OnClickMouse callbacks are captured while Restart runs.
 * Afterwards the server's tasks.json, its merged files and an empty task query confirm the upload
 * finished.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json.Linq;
using Xunit;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests.Jobs
{
    [Collection("Jobs")]
    public class UploadJobTests
    {
        readonly JobsFixture server;
        public UploadJobTests(JobsFixture server) { this.server = server; }

        [Fact]
        public void The_open_upload_task_is_sent_in_3MB_blocks_and_merged_on_the_server()
        {
            string models = server.Start("1");
            // AppData is static, so these values stay set for the service; they match the user id
            // 1 and client number client-1 passed to the API and queried at the end.
            AppData.MyInfo = new UserDto { id = 1, loginid = "alice", lastname = "alice" };
            AppData.ClientNo = "client-1";
            string folder = Path.Combine(JobsFixture.TempDir("up"), "house");
            Directory.CreateDirectory(folder);
            var bytes = new byte[4 * 1024 * 1024];
            // Random bytes from a fixed seed barely compress, so the zip stays near 4 MB: 4194304
            // / 3145728 is about 1.33, which rounds up to 2 blocks.
            new Random(5).NextBytes(bytes);
            File.WriteAllBytes(Path.Combine(folder, "3d.svf"), bytes);
            string zip = Path.Combine(models, "up", "house.zip");
            Directory.CreateDirectory(Path.GetDirectoryName(zip));
            Assert.True(ZipUtil.ZipDirectory(folder, zip));
            int blocks = (int)Math.Ceiling(new FileInfo(zip).Length / 3145728.0);
            Assert.Equal(2, blocks);
            var created = BdipApi.CreateLvmUploadTask("", "house", "house/3d.svf", "", "1", "0", "/up/house", 1, "alice", "11", "client-1", blocks, 0, "", 0);
            Assert.True(created.ReadIsOk());
            string taskid = (string)((JObject)created.data)["taskid"];
            var events = new List<string>();
            ModelFileUploadService.OnClickMouseDelegate listen = (code, data, sender, e) => events.Add(code);
            ModelFileUploadService.Instance.OnClickMouse += listen;
            try
            {
                // The assertions right after this call expect the upload to have finished by the
                // time Restart returns; the listener is removed in finally so the singleton keeps
                // no handler from this test.
                ModelFileUploadService.Instance.Restart();
            }
            finally { ModelFileUploadService.Instance.OnClickMouse -= listen; }

            Assert.Contains("back_service_callback_upload_suceess", events);
            var task = JArray.Parse(File.ReadAllText(Path.Combine(server.Data, "tasks.json"))).Single(t => (string)t["taskid"] == taskid);
            Assert.True((bool)task["merged"]);
            Assert.Equal(blocks, (int)task["filecountsuccess"]);
            // The merged folder must hold both the rebuilt zip, byte-equal to the one sent, and
            // its unpacked contents.
            string merged = Path.Combine(server.Data, "files", "models", "m" + task["lvmid"]);
            Assert.Equal(File.ReadAllBytes(zip), File.ReadAllBytes(Path.Combine(merged, "house.zip")));
            Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(merged, "house", "3d.svf")));
            // No open upload task may remain for user 1 on client-1.
            Assert.Empty(BdipApi.QueryLvmUploadTask(1, "client-1").data as JArray);
        }
    }
}
