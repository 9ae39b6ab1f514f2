/*
 * Records, per file URL, whether its download succeeded; LvmFilePathDto counts these results.
 */
namespace ZenlaVia.Core.Model.Api
{
    /// <summary>
    /// 单个文件的下载结果
    /// </summary>
    public class FileDownState
    {
        public string fileUrl { get; set; }
        public bool downok { get; set; }
    }
}
