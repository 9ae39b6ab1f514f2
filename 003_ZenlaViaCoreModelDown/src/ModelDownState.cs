/*
 * Holds the download state of one model version as two counts, files in total and files finished,
 * plus two values derived from them on every read. Both derived values test for a FileCount of
 * zero, so a version with no files counts as neither complete nor partly done.
 */
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.Api;

namespace ZenlaVia.Core.Model.Down
{
    /// <summary>
    /// 一个模型版本的下载状态
    /// </summary>
    public class ModelDownState
    {
        public LvmDto lvm { get; set; }

        /// <summary>
        /// 已导入离线模型（不需下载）
        /// </summary>
        public bool IsLoadedOffline { get; set; }

        public ConstantDefine.DownloadState DownState { get; set; }

        /// <summary>
        /// 模型的文件数
        /// </summary>
        public int FileCount { get; set; }

        /// <summary>
        /// 已下载成功的文件数
        /// </summary>
        public int FileDownCount { get; set; }

        /// <summary>
        /// 全部文件已下载
        /// </summary>
        public bool IsFileDownAll
        {
            get { return FileCount > 0 && FileDownCount >= FileCount; }
        }

        /// <summary>
        /// 下载进度（0-100）
        /// </summary>
        public int FileDownPercent
        {
            // Integer division truncates: 3 of 7 files gives 300 / 7 = 42.
            get { return FileCount > 0 ? FileDownCount * 100 / FileCount : 0; }
        }
    }
}
