using System.IO;
using System.Linq;
using System.Text;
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

                var files = Directory.GetFiles(target, "*", SearchOption.AllDirectories).Select(f => File.ReadAllText(f)).OrderBy(x => x);
                Assert.Equal(new[] { "properties", "svf" }, files);
            }
        }

        [Fact]
        public void ReadFileByte_reads_blocks_and_the_rest_in_the_last()
        {
            using (var dir = new TempFolder())
            {
                string file = dir.File("f.bin", "0123456789");
                Assert.Equal("345", Encoding.ASCII.GetString(FileAccessHelper.ReadFileByte(file, 1, 3)));
                Assert.Equal("9", Encoding.ASCII.GetString(FileAccessHelper.ReadFileByte(file, 3, 3)));
                Assert.Equal(FileAccessHelper.GetMd5HashFromFile(file), FileAccessHelper.GetMd5HashFromByteArray(FileAccessHelper.ReadFileByte(file)));
                Assert.Equal("781e5e245d69b566979b86e28d23f2c7", FileAccessHelper.GetMd5HashFromFile(file));
            }
        }

        [Fact]
        public void FindAdditionDirectories_gives_the_folders_made_in_between()
        {
            using (var dir = new TempFolder())
            {
                Directory.CreateDirectory(Path.Combine(dir.Path, "old"));
                var before = FileAccessHelper.GetSubDirectories(dir.Path);
                Directory.CreateDirectory(Path.Combine(dir.Path, "new"));
                var after = FileAccessHelper.GetSubDirectories(dir.Path);

                Assert.Equal(new[] { "new" }, FileAccessHelper.FindAdditionDirectories(after, before).Values.Select(d => d.Name));
            }
        }
    }
}
