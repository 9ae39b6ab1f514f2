/*
 * A serializable record of one upload task made of plain auto-properties only; file counts are
 * ints, while times, model version and task id are raw strings, so no parsing or checking happens
 * here.
 */
using System;

namespace RenreVia.BimEngine.Revit.Core.Model
{
    /// <summary>
    /// 字典 上传任务
    /// </summary>
    [Serializable]
    public class UploadTaskEntity
    {
        /// <summary>
        /// id
        /// </summary>
        public int id { get; set; }

        public int lvmid { get; set; }

        public string modelVersion { get; set; }

        public string modelName { get; set; }

        public string clientIp { get; set; }

        public string clientNo { get; set; }

        public string createtime { get; set; }

        /// <summary>
        /// Nothing here ties filecountsuccess to filecounttotal or bounds either value.
        /// </summary>
        public int filecountsuccess { get; set; }

        public int filecounttotal { get; set; }

        public string path { get; set; }

        public int project { get; set; }

        public string taskid { get; set; }
        public int treeid { get; set; }
        public string updatetime { get; set; }
        public string uploadtype { get; set; }
        public int userid { get; set; }
        public string username { get; set; }
    }
}
