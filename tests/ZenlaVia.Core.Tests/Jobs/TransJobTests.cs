/*
 * Covers the cloud conversion pipeline and the converter's progress parsing. The first test
 * installs the converter stub where AppData expects it and puts a random 100,000-byte source and a
 * waiting trans record (transState 0) on the stub server. It starts the download, conversion and
 * upload tasks and polls trans.json until the state is 2. It then checks the downloaded bytes,
 * checks that the produced 3d.svf contains the source's MD5, and checks that the server's merged
 * upload equals the local zip. The second test runs a shell script through RunExeBatProcess and
 * checks the progress it reports.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Threading;
using Newtonsoft.Json.Linq;
using Xunit;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Service.Trans;
using ZenlaVia.Core.Task.Trans;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests.Jobs
{
    [Collection("Jobs")]
    public class TransJobTests
    {
        readonly JobsFixture server;
        public TransJobTests(JobsFixture server) { this.server = server; }

        [Fact]
        public void A_waiting_source_model_is_downloaded_converted_zipped_uploaded_and_marked_converted()
        {
            string models = server.Start("2");
            AppData.ClientNo = "worker-1";
            InstallConverter(AppData.ModelTransEntityData.CommandRevitPath);
            var source = new byte[100000];
            // Seed 7 gives the same 100,000 bytes on every run.
            new Random(7).NextBytes(source);
            // Put writes text, so it is used only to create the folder and file, which
            // WriteAllBytes then fills with the binary source.
            server.Put("files/trans/house.rvt", "");
            File.WriteAllBytes(Path.Combine(server.Data, "files", "trans", "house.rvt"), source);
            server.Put("trans.json", new[] { new { id = 1, projectId = 1, modelName = "house", userid = 1, physicalAddress = "house.rvt", guid = "g1", dirId = 0, transState = 0 } });

            DownLoadTransSourceFileTask.Instance.StartTask();
            ModelTransTask.Instance.StartTask();
            ModelTransUploadTask.Instance.StartTask();
            try
            {
                // Polls up to 600 times at 100 ms, about 60 s; a -1 from State while the file is
                // rewritten just keeps the loop going.
                for (int i = 0; i < 600 && State() != 2; i++) Thread.Sleep(100);
            }
            finally
            {
                ModelTransUploadTask.Instance.StopTask();
                ModelTransTask.Instance.StopTask();
                DownLoadTransSourceFileTask.Instance.ToggleTask(); // its own service runs: the toggle stops it
            }

            Assert.Equal(2, State());
            Assert.False(DownLoadTransSourceFileService.Instance.Running);
            // Local work folders sit under the model folder, then the platform code P2 and
            // cloudtrans, with down holding the source and process the output and its zip.
            string trans = Path.Combine(models, "P2", "cloudtrans");
            Assert.Equal(source, File.ReadAllBytes(Path.Combine(trans, "down", "house.rvt")));
            string svf = File.ReadAllText(Path.Combine(trans, "process", "house", "3d.svf"));
            using (var md5 = MD5.Create())
                Assert.Contains(BitConverter.ToString(md5.ComputeHash(source)).Replace("-", "").ToLowerInvariant(), svf);
            // tasks.json records the upload on the server; the task is found by the trans guid g1
            // and must be marked merged.
            var task = (JObject)JArray.Parse(File.ReadAllText(Path.Combine(server.Data, "tasks.json"))).Single(t => (string)t["taskid"] == "g1");
            Assert.True((bool)task["merged"]);
            Assert.EndsWith("house.rvt", (string)task["sourcefile"]);
            // The merged file is searched for by name across the models folder, and exactly one
            // must exist.
            string merged = Directory.GetFiles(Path.Combine(server.Data, "files", "models"), "g1.zip", SearchOption.AllDirectories).Single();
            Assert.Equal(File.ReadAllBytes(Path.Combine(trans, "process", "house.zip")), File.ReadAllBytes(merged));
        }

        [Fact]
        public void A_converter_line_without_a_percentage_keeps_the_progress_it_had()
        {
            string script = Path.Combine(JobsFixture.TempDir("cli"), "cli.sh");
            // Three output lines yield only two reports, 20 then 50, with no drop between them.
            File.WriteAllText(script, "echo 'Uploading 100%'\necho 'Processing model'\necho 'Processing 50%'\n");
            var progress = new List<int>();

            // Exit code 0 shows the script ran to its end; the callback collects each reported
            // value in order.
            Assert.Equal(0, SystemUtil.RunExeBatProcess("/bin/sh", script, p => progress.Add(p)));
            Assert.Equal(new[] { 20, 50 }, progress);
        }

        /// <summary>The source's state in the server's trans.json; -1 while the server is rewriting the file.</summary>
        int State()
        {
            string json = File.ReadAllText(Path.Combine(server.Data, "trans.json"));
            // An empty file means the server is rewriting it, so -1 is returned; otherwise the
            // first record's transState is returned.
            return json == "" ? -1 : (int)JArray.Parse(json)[0]["transState"];
        }

        /// <summary>The installer's part: the converter (stubs/ForgeEngineRvtCLI) where the start-up looks for it.</summary>
        static void InstallConverter(string path)
        {
            // The folder is created first since the configured path may not exist yet, and the
            // copy overwrites a converter left by an earlier run.
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.Copy(JobsFixture.FindStubExe("ForgeEngineRvtCLI"), path, true);
        }
    }
}
