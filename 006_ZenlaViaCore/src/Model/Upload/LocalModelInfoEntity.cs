using System;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Model.Upload
{
    /// <summary>
    /// 本地型号上传实体
    /// </summary>
    public class LocalModelInfoEntity
    {
        /// <summary>
        /// 文件总数
        /// </summary>
        public int FileTotalCount { set; get; }

        /// <summary>
        /// 文件上传成功数
        /// </summary>
        public int FileSuccessCount { set; get; }

        /// <summary>
        /// 3D Url
        /// </summary>
        public string UrlOf3D { get; set; }

        /// <summary>
        /// 2D Url
        /// </summary>
        public string UrlOf2D { get; set; }

        /// <summary>
        /// 路径
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// 全路径 压缩文件地址
        /// </summary>
        public string FullSvfZipFilePath { get; set; }

        /// <summary>
        /// 第次修改链接地址 处理路径 加上\\ /
        /// </summary>
        public void DealPathUrl()
        {
            // Path and both URLs pass through StringUtil.PrependPath.
            Path = StringUtil.PrependPath(Path);
            UrlOf3D = StringUtil.PrependPath(UrlOf3D);
            UrlOf2D = StringUtil.PrependPath(UrlOf2D);
        }

        /// <summary>
        /// 源文件大小 字节为单位
        /// </summary>
        public long ProcessZipFileSize
        {
            get
            {
                long size = FileAccessHelper.GetFileSize(FullSvfZipFilePath);
                return size;
            }
        }
        /// <summary>
        /// 预估上传文件快总数
        /// </summary>
        public int ProcessZipFileBlockCount
        {
            get
            {
                long size = this.ProcessZipFileSize;
                // The block size is 3145728 bytes, which is 3 MiB. A 7 MiB file gives 7/3 = 2.33,
                // which rounds up to 3 blocks. An empty or missing file gives 0.
                double per = size / 3145728.00;
                return size > 0 ? (int)Math.Ceiling(per) : 0;
            }
        }
    }

}
