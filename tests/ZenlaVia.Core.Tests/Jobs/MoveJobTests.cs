/*
 * Checks the move of the model library to a new install folder. Move writes a model file, records
 * the old and new install paths through InstallService, and points ApplicationPath and
 * LocalModelFullPath at the old folder. It then starts MoveModelTask and collects EventBusService
 * codes until a finish or fail code arrives. The test first blocks the target with a file named
 * models to force a failure. It then removes that file and expects the full move, with its event
 * sequence and updated paths.
 */
using System.Collections.Generic;
using System.IO;
using System.Threading;
using Xunit;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Task;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests.Jobs
{
    [Collection("Jobs")]
    public class MoveJobTests
    {
        static List<string> Move(string from, string to)
        {
            File.WriteAllText(Path.Combine(from, "models", "m7", "3d.svf"), "svf");
            InstallService.Instance.RegistrySaveInstallPath(from); // the program folder, as the installer records it
            InstallService.Instance.RegistrySaveInstallPathNew(to);
            WpfApplicationHelper.ApplicationPath = from;
            AppData.LocalModelFullPath = Path.Combine(from, "models");
            var events = new List<string>();
            EventBusService.OnClickMouseDelegate listen = (code, data, sender, e) => events.Add(code);
            EventBusService.Instance.OnClickMouse += listen;
            try
            {
                MoveModelTask.Instance.StartTask();
                // Polls up to 100 times at 100 ms, about 10 s, for either final code.
                for (int i = 0; i < 100 && !events.Exists(x => x == "move_model_finish" || x == "move_model_fail"); i++) Thread.Sleep(100);
            }
            finally
            {
                EventBusService.Instance.OnClickMouse -= listen;
                BackgroundTask.Instance.StopTask();
            }
            return events;
        }

        [Fact]
        public void The_model_library_moves_to_the_new_folder_or_the_move_says_it_failed()
        {
            // The current registry install path is read first so it can be written back at the
            // end, since both moves overwrite it.
            string from = JobsFixture.TempDir("old"), to = JobsFixture.TempDir("new"), installed = InstallService.Instance.RegistryReadInstallPath();
            Directory.CreateDirectory(Path.Combine(from, "models", "m7"));
            // A plain file at to/models keeps a models folder from being made there, so the first
            // move must fail and leave the source file in place.
            File.WriteAllText(Path.Combine(to, "models"), "a file where the model folder must go");
            var failed = Move(from, to);
            Assert.Equal("move_model_fail", failed[failed.Count - 1]);
            Assert.True(File.Exists(Path.Combine(from, "models", "m7", "3d.svf")));

            File.Delete(Path.Combine(to, "models"));
            var moved = Move(from, to);
            Assert.Equal(new[] { "move_model_start", "move_model_doing", "move_model_deleting", "move_model_finish" }, moved);
            Assert.Equal("svf", File.ReadAllText(Path.Combine(to, "models", "m7", "3d.svf")));
            // After success the old folder is gone entirely, LocalModelFullPath and the recorded
            // install path point at the new folder, and no pending new path remains.
            Assert.False(Directory.Exists(from));
            Assert.Equal(Path.Combine(to, "models"), AppData.LocalModelFullPath);
            Assert.Equal(to, InstallService.Instance.RegistryReadInstallPath());
            Assert.False(InstallService.Instance.HasInstallPathNew());
            // Writes back an empty path when none was recorded before the test.
            InstallService.Instance.RegistrySaveInstallPath(installed ?? "");
            Directory.Delete(to, true);
        }
    }
}
