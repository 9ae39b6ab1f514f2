/*
 * Runs the background update task against the shared test server and checks that it fetches and
 * installs only the newer of two configuration updates. The test publishes an index with two
 * zipped items and starts the singleton AutoUpdateTask. It then polls the local index file until
 * the newer item is marked fully successful, stops the task, and checks both the Conf folder and
 * the saved index.
 */
using System.IO;
using System.Linq;
using System.Threading;
using Xunit;
using ZenlaVia.Core.Model.Update;
using ZenlaVia.Core.Task;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests.Jobs
{
    [Collection("Jobs")]
    public class UpdateJobTests
    {
        readonly JobsFixture server;
        public UpdateJobTests(JobsFixture server) { this.server = server; }

        [Fact]
        public void Newer_configuration_updates_are_downloaded_and_unzipped_into_the_program_folder()
        {
            server.Start("1");
            Zip("files/upd/new.zip", "extra.conf", "new");
            Zip("files/upd/old.zip", "old.conf", "old");
            // Item new carries the higher Ver2, so it is the one the task should install; old, at
            // Ver2 0, must never be downloaded.
            server.Put("update/P1/0/index.list", new
            {
                Id = "P1-0", BdipCode = "P1", AppVer1 = 0, AppVer2 = 1,
                UpdateList = new[] { new { Id = "new", Kind = 1, Ver1 = 0, Ver2 = 1, Url = "upd/new.zip" }, new { Id = "old", Kind = 1, Ver1 = 0, Ver2 = 0, Url = "upd/old.zip" } }
            });
            string index = WpfApplicationHelper.GetApplicationUpdateIndexList("P1", 0);

            AutoUpdateTask.Instance.StartTask();
            try
            {
                // Polls at most 100 times at 100 ms each, about ten seconds, and stops early once
                // Installed sees the flag; StopTask sits in finally so the singleton task does not
                // keep running into later tests.
                for (int i = 0; i < 100 && !Installed(index); i++) Thread.Sleep(100);
            }
            finally { AutoUpdateTask.Instance.StopTask(); }

            // extra.conf holding new proves the newer zip was unpacked into the program's Conf
            // folder, and the absence of old.conf proves the older zip was skipped.
            Assert.Equal("new", File.ReadAllText(Path.Combine(WpfApplicationHelper.ApplicationPath, "Conf", "extra.conf")));
            Assert.False(File.Exists(Path.Combine(WpfApplicationHelper.ApplicationPath, "Conf", "old.conf")));
            var items = JsonHelper.Deserialize<UpdateListEntity>(FileAccessHelper.ReaderTxtFile(index)).UpdateList;
            Assert.True(items.Single(i => i.Id == "new").HasAllSuccess);
            Assert.False(items.Single(i => i.Id == "old").HasDownloadSuccess);
        }

        /// <summary>
        /// Returns false while the local index file does not exist yet, so the poll keeps waiting
        /// instead of throwing.
        /// </summary>
        static bool Installed(string index)
        {
            var list = File.Exists(index) ? JsonHelper.Deserialize<UpdateListEntity>(FileAccessHelper.ReaderTxtFile(index)) : null;
            return list != null && list.UpdateList.Any(i => i.Id == "new" && i.HasAllSuccess);
        }

        /// <summary>An update zip holding Conf/name, made with the core's own zip.</summary>
        void Zip(string rel, string name, string text)
        {
            // Zipping a folder named Conf puts the file under Conf in the archive, which is where
            // the test later looks for it below the application path.
            string conf = Path.Combine(JobsFixture.TempDir("zip"), "Conf");
            Directory.CreateDirectory(conf);
            File.WriteAllText(Path.Combine(conf, name), text);
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(server.Data, rel)));
            Assert.True(ZipUtil.ZipDirectory(conf, Path.Combine(server.Data, rel)));
        }
    }
}
