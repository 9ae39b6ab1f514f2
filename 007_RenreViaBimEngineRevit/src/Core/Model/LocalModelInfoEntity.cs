using ZenlaVia.Core.Utils;
using System;
using Newtonsoft.Json;

namespace RenreVia.BimEngine.Revit.Core.Model
{
    /// <summary>
    /// local存证的ModelInfo
    /// </summary>
    public class LocalModelInfoEntity
    {
        /// <summary>
        /// 模型文件总数
        /// </summary>
        public int FileTotalCount { get; set; }
        /// <summary>
        /// 成功转换数
        /// </summary>
        public int FileSuccessCount { get; set; }
        /// <summary>
        /// URL for 3d
        /// </summary>
        public string UrlOf3D { get; set; }
        /// <summary>
        /// URL for 2D
        /// </summary>
        public string UrlOf2D { get; set; }
        /// <summary>
        /// Path
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// Full svf.zip file path
        /// </summary>
        public string FullSvfZipFilePath { get; set; }

        /// <summary>
        /// deal path and url info
        /// </summary>
        public void DealPathUrl()
        {
            // Path and both URLs go through the same PrependPath step, so calling this twice
            // applies it twice; call it once per loaded record.
            Path = StringUtil.PrependPath(Path);
            UrlOf3D = StringUtil.PrependPath(UrlOf3D);
            UrlOf2D = StringUtil.PrependPath(UrlOf2D);
        }

        /// <summary>
        /// Process zip file size
        /// </summary>
        public long ProcessZipFileSize
        {
            // Read from disk on every access, so the value follows the zip as it is rewritten and
            // is not cached.
            get { return FileAccessHelper.GetFileSize(FullSvfZipFilePath); }
        }

        /// <summary>
        /// Process zip file block count
        /// </summary>
        public int ProcessZipFileBlockCount
        {
            get
            {
                long fileSize = ProcessZipFileSize;
                // Blocks are 3 MiB; dividing by a double keeps the remainder so Ceiling can count
                // a partial last block, e.g. 7 MiB gives 2.33, so 3 blocks.
                double count = fileSize / (3 * 1024.0 * 1024.0);
                // A missing or empty zip reports size zero or less, which yields zero blocks
                // rather than a negative count.
                return fileSize > 0 ? ((int)Math.Ceiling(count)) : 0;
            }
        }
    }
}
