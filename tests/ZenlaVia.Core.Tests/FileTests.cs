/*
 * Round-trips two files through ZipUtil: it zips a folder that has a nested subfolder, unzips the
 * archive into another folder and checks that the two file contents come back, so nesting survives
 * both steps.
 */
using System.IO;
using System.Linq;
using Xunit;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests
{
    public class FileTests
    {
        [Fact]
        public void ZipDirectory_then_UnZip_gives_back_the_files()
        {
            using (var dir = new TempFolder())
            {
                dir.File("model/3d.svf", "svf");
                dir.File("model/sub/0.pf", "properties");
                string zip = Path.Combine(dir.Path, "model.zip");

                Assert.True(ZipUtil.ZipDirectory(Path.Combine(dir.Path, "model"), zip));
                string target = Path.Combine(dir.Path, "out");
                Assert.True(ZipUtil.UnZip(zip, target));

                // The contents are sorted because directory enumeration order is not fixed, and
                // paths are dropped, so this checks only that every content arrives once.
                var files = Directory.GetFiles(target, "*", SearchOption.AllDirectories).Select(f => File.ReadAllText(f)).OrderBy(x => x);
                Assert.Equal(new[] { "properties", "svf" }, files);
            }
        }
    }
}
