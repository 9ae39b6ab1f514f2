/*
 * Exercises the loader's install, uninstall, upgrade and running-process check on Mono, using a
 * per-test temp root and an emulated registry kept in a temp folder. xUnit creates a new instance
 * for each test: the constructor redirects the registry, creates the Uninstall key and subscribes
 * Record to the event bus. Dispose unsubscribes, clears the registered install info and deletes
 * the root. Record collects the event codes and progress percents the services publish, so tests
 * can check their order and final values. Payload writes the small setup folder that install
 * copies.
 */
using Microsoft.Win32;
using RenreViaLoader.Core.Commons;
using RenreViaLoader.Core.Model;
using RenreViaLoader.Core.Service;
using RenreViaLoader.Core.Task;
using RenreViaLoader.Core.Utils;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Xunit;
using InstallInfoDefine = ZenlaVia.Core.Commons.InstallInfoDefine;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Service;

namespace RenreViaLoader.Tests
{
    /// <summary>
    /// Install, uninstall and upgrade through the loader's services, on temp folders and Mono's
    /// emulated registry (kept in a temp folder through MONO_REGISTRY_PATH).
    /// </summary>
    public class InstallProcessServiceTests : IDisposable
    {
        /// <summary>
        /// Uninstall entries are expected under the 32-bit view of the Uninstall key.
        /// </summary>
        const string UninstallKey = "SOFTWARE\\Wow6432Node\\Microsoft\\Windows\\CurrentVersion\\Uninstall";
        readonly string root = Path.Combine(Path.GetTempPath(), "RenreViaLoaderTests_" + Guid.NewGuid().ToString("N"));
        readonly List<string> events = new List<string>();
        readonly List<int> percents = new List<int>();

        public InstallProcessServiceTests()
        {
            // The registry folder has a fixed name shared by all tests, so the cleanup in Dispose
            // keeps one test's entries from leaking into the next.
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "RenreViaLoaderTests_registry"));
            // Windows has this key; the emulated registry starts without it.
            Registry.LocalMachine.CreateSubKey(UninstallKey).Close();
            // EventBusService is a singleton; unsubscribing in Dispose stops finished test
            // instances from collecting later tests' events.
            EventBusService.Instance.OnClickMouse += Record;
        }

        public void Dispose()
        {
            EventBusService.Instance.OnClickMouse -= Record;
            RegistryKeyUtil.CleanInstallRetistInfoAll();
            Directory.Delete(root, true);
        }

        void Record(string eventCode, object data, object sender, EventArgs e)
        {
            events.Add(eventCode);
            // Only ModelData payloads carry a percent, so percents can hold fewer items than
            // events.
            if (data is ModelData)
                percents.Add(((ModelData)data).Percent);
        }

        string Payload()
        {
            string source = Path.Combine(root, "setup");
            Directory.CreateDirectory(Path.Combine(source, "Fonts"));
            File.WriteAllText(Path.Combine(source, "RenreVia.exe"), "app");
            File.WriteAllText(Path.Combine(source, "RenreViaLoader.exe"), "loader");
            File.WriteAllText(Path.Combine(source, "Fonts", "txt.shx"), "font");
            return source;
        }

        static RegistryKey UninstallEntry()
        {
            // OpenSubKey returns null when the entry is absent, which the uninstall test relies
            // on.
            return Registry.LocalMachine.OpenSubKey(UninstallKey + "\\" + InstallInfoDefine.menuNameTwo);
        }

        [Fact]
        public void Install_CopiesPayload_RegistersProtocolAndUninstallEntry()
        {
            // The path contains a space, so the registry command values must quote the executable
            // path.
            string target = Path.Combine(root, "Program Files", "CydetecRenreVia");
            InstallProcessService.Instance.InstallProcessStart(Payload(), target);

            Assert.Equal("font", File.ReadAllText(Path.Combine(target, "Fonts", "txt.shx")));
            Assert.True(File.Exists(Path.Combine(target, "RenreVia.exe")));
            Assert.Equal(target, InstallService.Instance.RegistryReadInstallPath());
            Assert.Equal("install_process_start", events[0]);
            Assert.Equal("install_process_success", events[events.Count - 1]);
            Assert.Equal(100, percents[percents.Count - 1]);

            RegistryKey command = Registry.ClassesRoot.OpenSubKey("RenreVia\\shell\\open\\command");
            Assert.Equal("\"" + Path.Combine(target, "RenreVia.exe") + "\" \"%1\"", command.GetValue(null));
            RegistryKey entry = UninstallEntry();
            Assert.Equal(target, entry.GetValue("InstallLocation"));
            Assert.Equal("\"" + Path.Combine(target, "RenreViaLoader.exe") + "\" \"-uninstall\"", entry.GetValue("UninstallString"));
            Assert.True(InstallCheckService.Instance.HasInstallTwo());
            // Install registers under menuNameTwo, so only HasInstallTwo reports an installation.
            Assert.False(InstallCheckService.Instance.HasInstallOne());
        }

        [Fact]
        public void Uninstall_DeletesInstalledFilesAndEntries_KeepsOtherFiles()
        {
            string target = Path.Combine(root, "CydetecRenreVia");
            InstallProcessService.Instance.InstallProcessStart(Payload(), target);
            // A file added after install must survive uninstall; events are cleared so that only
            // uninstall's events are checked.
            File.WriteAllText(Path.Combine(target, "user.txt"), "mine");
            events.Clear();

            InstallProcessService.Instance.UninstallProcessStart();

            Assert.Equal("uninstall_process_success", events[events.Count - 1]);
            // Only user.txt remains: the installed files and the Fonts folder are removed, but the
            // target folder itself is kept.
            Assert.Equal(new[] { "user.txt" }, Array.ConvertAll(Directory.GetFileSystemEntries(target), Path.GetFileName));
            Assert.Null(Registry.ClassesRoot.OpenSubKey("RenreVia"));
            Assert.Null(UninstallEntry());
            Assert.False(InstallCheckService.Instance.HasInstallTwo());
        }

        [Fact]
        public void Upgrade_RunsTheOlderUninstallerWithUpgradeFlag_AndWaitsForIt()
        {
            Directory.CreateDirectory(root);
            string oldLoader = Path.Combine(root, "old-loader.sh");
            // The script sleeps for one second, then writes its arguments to a .args file next to
            // itself. Finding that file right after the call shows the service waited for the
            // script to exit.
            File.WriteAllText(oldLoader, "#!/bin/sh\nsleep 1\necho \"$@\" > \"$0.args\"\n");
            Process.Start("chmod", "+x \"" + oldLoader + "\"").WaitForExit();
            BdipInstallInfoEntity old = new BdipInstallInfoEntity();
            old.RegistryKeyNodeName = InstallInfoDefine.menuNameTwo;
            old.DisplayName = old.DisplayVersion = old.HelpLink = old.URLInfoAbout = "";
            old.InstallLocation = root;
            old.UninstallExePath = oldLoader;
            old.InstallerVersion = InstallInfoDefine.安装程序版本_二代;
            // Registers the script as the uninstaller of an existing second-generation install.
            RegistryKeyUtil.RegisteUninstallInfo(old);

            InstallProcessService.Instance.BeforeInstall_UninstallOne();
            // The first-generation step must not run the second-generation uninstaller.
            Assert.False(File.Exists(oldLoader + ".args"));
            InstallProcessService.Instance.BeforeInstall_UninstallTwo();

            Assert.Equal("-uninstall -upgrade", File.ReadAllText(oldLoader + ".args").Trim());
        }

        [Fact]
        public void CheckTask_ReportsRunningRenreVia()
        {
            Directory.CreateDirectory(root);
            string fake = Path.Combine(root, "RenreVia");
            // A copy of /bin/sleep named RenreVia appears in the process list under that name.
            File.Copy("/bin/sleep", fake);
            Process.Start("chmod", "+x \"" + fake + "\"").WaitForExit();
            Process running = Process.Start(fake, "30");
            // Gives the process time to start before the check looks for it.
            System.Threading.Thread.Sleep(300);
            try
            {
                InstallCheckTask.Instance.RunTask();
                Assert.True(AppData.CheckProcessData.HasExe);
                Assert.Contains("RenreVia", AppData.CheckProcessData.ErrorMsg);
                // The check publishes exactly these two events, in this order.
                Assert.Equal(new[] { "install_check_start", "install_check_done" }, events);
            }
            finally
            {
                running.Kill();
                running.WaitForExit();
            }
            // After the process is killed and has exited, a second check reports no running
            // RenreVia.
            InstallCheckTask.Instance.RunTask();
            Assert.False(AppData.CheckProcessData.HasExe);
        }
    }
}
