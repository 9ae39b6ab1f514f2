/*
 * Holds a model's save folder, its two URL lists and a per-file download result map, exposing
 * total and succeeded counts derived from that map on each read.
 */
using System.Collections.Generic;
using System.Linq;

namespace ZenlaVia.Core.Model.Api
{
    /// <summary>
    /// 模型的文件列表（3D、2D）及各文件的下载结果
    /// </summary>
    public class LvmFilePathDto
    {
        public string modelFileSaveDir { get; set; }
        public List<string> urlFileList { get; set; }
        public List<string> tdurlFileList { get; set; }

        /// <summary>
        /// Initialized here so both counts work before any result is added; each returns 0 then.
        /// </summary>
        public Dictionary<string, FileDownState> FileDownList { get; set; } = new Dictionary<string, FileDownState>();

        public int FileDownListCount
        {
            get { return FileDownList.Count; }
        }

        public int FileDownOkListCount
        {
            get { return FileDownList.Values.Count(x => x.downok); }
        }
    }
}
