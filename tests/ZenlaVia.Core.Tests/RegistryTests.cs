/*
 * Registers the custom protocol for an executable path under HKEY_CLASSES_ROOT and checks its
 * shell\open\command subkey exists. It then checks that CleanInstallRetistInfo, given the same
 * list, removes the whole protocol key.
 */
using Microsoft.Win32;
using Xunit;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests
{
    public class RegistryTests
    {
        [Fact]
        public void CleanInstallRetistInfo_removes_the_protocol_with_its_command_keys()
        {
            var installed = new InstallfileListEntity();
            RegistryKeyUtil.RegisteWindowsSelfProtocal2(installed, "/opt/RenreVia/RenreVia.exe");
            Assert.NotNull(Registry.ClassesRoot.OpenSubKey(InstallInfoDefine.自定义协议_子项_RenreVia + "\\shell\\open\\command"));

            Assert.True(RegistryKeyUtil.CleanInstallRetistInfo(installed));
            Assert.Null(Registry.ClassesRoot.OpenSubKey(InstallInfoDefine.自定义协议_子项_RenreVia));
        }
    }
}
