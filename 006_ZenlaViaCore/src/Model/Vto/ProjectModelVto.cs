/*
 * One project-model row in the download list, holding ids, names, URLs, state text and the user's
 * checkbox and download flags. DownState turns those flags into the status text shown for the row.
 * Reading it also updates shared DownloadTask fields and can stop ProjecModelService.
 */
using ZenlaVia.Core.Task;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Service;

namespace ZenlaVia.Core.Model.Vto
{
    public class ProjectModelVto
    {
        public string prjid { get; set; }
        public string prjname { get; set; }
        public long lvmid { get; set; }
        public string lvmname { get; set; }
        public int modelVersion { get; set; }
        public string state { get; set; }
        public string statelabel { get; set; }
        public string url { get; set; }
        public string tdurl { get; set; }
        public string hasurl { get; set; }
        public string hastdurl { get; set; }
        public long state_id { get; set; }

        /// <summary>
        /// 下载状态 不会持久存储
        /// </summary>
        public string downStatus { get; set; }
        /// <summary>
        /// 下载状态 复选框是否选中
        /// </summary>
        public bool IsCheckboxChecked { get; set; }

        public bool IsCheckboxCheckedInDownQueue
        {
            // Reads true while the model is queued even if the box is unchecked. The setter only
            // changes IsCheckboxChecked, so writing false may still read back as true.
            get { return IsCheckboxChecked || (InDownQueue.HasValue && InDownQueue.Value); }
            set { IsCheckboxChecked = value; }
        }

        /// <summary>
        /// 是否在下载进程下载队列
        /// </summary>
        public bool? InDownQueue { get; set; }

        /// <summary>
        /// 下载的顺序
        /// </summary>
        public int? DownOrder { get; set; }

        /// <summary>
        /// 双击或优先下载，会在 暂停、全部缓存、删除本地缓存之后做处理
        /// </summary>
        public bool Suspend { get; set; }


        public bool WaitDownload { get; set; }


        public bool LodingDownload { get; set; }


        public bool FirstDownLoad { get; set; }


        public bool FullCaching { get; set; }
        public bool Values { get; set; }

        public bool DeleteFile { get; set; }

        public bool? isHightLight = false;

        /// <summary>
        /// 下载状态提示
        /// </summary>
        public string DownState
        {
            get
            {
                // The flags are tested in this order: Suspend, FirstDownLoad, FullCaching,
                // DeleteFile; the first one set decides the text. DeleteFile also shows 暂停.
                if (Suspend)
                {
                    return "暂停";
                }
                else if (FirstDownLoad)
                {
                    // This branch and the queue branches store their text in the static
                    // DownloadTask.values, so reading this getter changes shared state.
                    DownloadTask.values = "优先下载";
                    return DownloadTask.values;
                }
                else if (FullCaching)
                {
                    return "全部缓存";
                }
                else if (DeleteFile)
                {
                    return "暂停";
                }
                else
                {
                    if (InDownQueue.HasValue && InDownQueue.Value)
                    {
                        // When the row is queued and DownloadTask.delStatus holds 删除, the getter
                        // calls ProjecModelService.Instance.Stop(true) and then clears delStatus.
                        // Only the first read after the delete mark stops the service; later reads
                        // of a queued row show 正在下载 again.
                        if (DownloadTask.delStatus == "删除")
                        {
                            ProjecModelService.Instance.Stop(true);
                            DownloadTask.delStatus = "";
                            return "暂停";
                        }
                            DownloadTask.values = "正在下载";
                        return DownloadTask.values;
                    }
                    else if (!InDownQueue.HasValue || (InDownQueue.HasValue && !InDownQueue.Value))
                    {
                        DownloadTask.values = "暂停";
                        return DownloadTask.values;
                    }
                    else
                    {
                        return string.Empty;
                    }
                }
            }
        }
       



    }

}
