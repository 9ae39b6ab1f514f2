using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Utils;
using System;

namespace ZenlaVia.Core.Model.Upload
{
    /// <summary>
    /// 各个专业的模型版本
    /// </summary>
    [Serializable]
    public class LvmNodeEntity
    {
        public int id { get; set; }
        public int modelVersion { get; set; }

        public string name { get; set; }

        public string project { get; set; }

        public string treeid { get; set; }

        /// <summary>
        /// 3dsvf url
        /// </summary>
        public string url { get; set; }

        /// <summary>
        /// 2dsvf url
        /// </summary>
        public string tdurl { get; set; }
        public string userid { get; set; }

        /// <summary>
        /// 创建人
        /// </summary>
        public string username { get; set; }
        /// <summary>
        /// 创建时间
        /// </summary>
        public string createtime { get; set; }
        /// <summary>
        /// 修改时间
        /// </summary>
        public string modifytime { get; set; }
        /// <summary>
        /// svfURL地址首段 预留字段
        /// </summary>
        public string urlFirstPart { get; set; }


        /// <summary>
        /// 读取本地模型svf全路径
        /// 注：回退的模型缓存文件有两种类型 渐进加密文件夹 2dsvf文件
        /// </summary>
        public string ReadLocal3dsvfFullUrl()
        {
            // This gives an empty string when url is not set, otherwise the local model root
            // combined with url.
            string result = String.IsNullOrEmpty(this.url) ? String.Empty : StringUtil.Combine(AppData.LocalModelFullPath, this.url, "/");
            return result;
        }

        /// <summary>
        /// 是否存在本地缓存模型路径
        /// </summary>
        /// <returns></returns>
        public bool HasLocal3dsvfFullUrl()
        {
            return FileAccessHelper.ExistsNotNullFile(ReadLocal3dsvfFullUrl());
        }

        /// <summary>
        /// 是否设置远程URL
        /// </summary>
        /// <returns></returns>
        public bool Has3dsvfUrl()
        {
            return !string.IsNullOrEmpty(this.url);
        }
    }
}
