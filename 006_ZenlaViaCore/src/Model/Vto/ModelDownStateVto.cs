/*
 * Carries one model's download state within a project: model and project ids and names, version,
 * URL and state label. It also has flags for queue priority and for which first action applies
 * (suspend, new download, full caching, delete).
 */
namespace ZenlaVia.Core.Model.Vto
{
    public class ModelDownStateVto
    {

        public long lvmid { get; set; }
        public string DownState { get; set; }
        public long state_id { get; set; }
        public string prjname { get; set; }
        public string lvmname { get; set; }
        public string statelabel { get; set; }
        public string prjid { get; set; }
        public long modelVersion { get; set; }
        public string url { get; set; }

        /// <summary>
        /// 是否可以优先加入下载队列标志
        /// </summary>
        public bool? FirstInDownQueue { get; set; }

        public bool FirstSuspend { get; set; }
        public bool NewFirstDownLoad{ get; set; }
        public bool FirstFullCaching { get; set; }
        public bool FirstDeleteFile { get; set; }


       

        private string lmvid = null;
    }
}
