/*
 * Serializable node of the model tree, marked by nodeType as a specialty, model or project node,
 * with its own list of child nodes. Model-only fields carry the remote 3D file URL. The
 * local-cache helpers turn that URL into a path under AppData.LocalModelFullPath and then ask
 * FileAccessHelper.ExistsNotNullFile about that path. HasLocal3dsvfFullUrl builds the path itself
 * through ReadLocal3dsvfFullUrl, which can rewrite file3dUrl as a side effect.
 */
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Utils;
using System;
using System.Collections.Generic;


namespace ZenlaVia.Core.Model.ModelTree
{
    /// <summary>
    /// 模型对象树节点
    /// </summary>
    [Serializable]
    public class ModelTreeEntity
    {

        public long id { get; set; }

        public int enable { get; set; }
        /// <summary>
        /// 节点名称
        /// </summary>
        public string nodeName { get; set; }

        /// <summary>
        /// 0: 专业 1 模型节点 2 项目节点
        /// </summary>
        public int nodeType { get; set; }
        /// <summary>
        /// 父节点
        /// </summary>
        public long parentId { get; set; }
        /// <summary>
        /// 用户ID
        /// </summary>
        public long userId { get; set; }

        /// <summary>
        /// 模型节点 才有值 
        /// </summary>
        public string modelId { get; set; }

        public string baseUrl { get; set; }

        /// <summary>
        /// 模型节点 才有值
        /// </summary>
        public string modelName { get; set; }

        /// <summary>
        /// 模型节点 才有值 创建人
        /// </summary>
        public string userName { get; set; }

        public string file3dUrl { get; set; }

        public string file2dUrl { get; set; }

        public int modelVersion { get;set;}

        public string fileType { get; set; }

        public int ifDrop { get; set; }

        public DateTime? dropTime { get; set; }

        public long? dropBy { get; set; }

        public List<ModelTreeEntity> childTreeModel { get; set; }

        /// <summary>
        /// Only nodeType 1 counts as a model node; 0 and 2 do not.
        /// </summary>
        public bool ReadIsModeNode()
        {
            return 1== this.nodeType;
        }

        /// <summary>
        /// 读取本地模型svf全路径
        /// 注：回退的模型缓存文件有两种类型 渐进加密文件夹 2dsvf文件
        /// </summary>
        public string ReadLocal3dsvfFullUrl()
        {
            String result = string.Empty;
            if (string.IsNullOrEmpty(baseUrl))
                return result;

            // The result stays empty when baseUrl or file3dUrl is empty.
            if (!string.IsNullOrEmpty(this.file3dUrl))
            {
                int indexOf = this.file3dUrl.IndexOf(this.baseUrl);
                if (indexOf > -1)
                {
                    this.file3dUrl = this.file3dUrl.Substring(indexOf);
                }
                result = StringUtil.Combine(AppData.LocalModelFullPath, this.file3dUrl, "/");
            }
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
            // Checks only file3dUrl and ignores baseUrl, so it can be true while
            // ReadLocal3dsvfFullUrl returns an empty string.
            return !string.IsNullOrEmpty(this.file3dUrl);
        }

    }
}
