/*
 * A serializable, self-nesting tree node: childTreeModel holds children of the same type, so a
 * whole tree travels as one object graph. TreeNodeDataEntity reads it in cloud mode, taking
 * nodeName as the label and id as the tree id.
 */
using System;
using System.Collections.Generic;

namespace RenreVia.BimEngine.Revit.Core.Model
{
    /// <summary>
    /// 模型树
    /// </summary>
    [Serializable]
    public class ModelTreeEntity
    {
        public long id { get; set; }
        public int enable { get; set; }
        public string nodeName { get; set; }
        public int nodeType { get; set; }
        public long parentId { get; set; }
        public long userId { get; set; }
        public string modelId { get; set; }
        public string baseUrl { get; set; }
        public string modelName { get; set; }
        public string userName { get; set; }
        public string file3dUrl { get; set; }
        public string file2dUrl { get; set; }
        /// <summary>
        /// 模型版本
        /// </summary>
        public int modelVersion { get; set; }
        /// <summary>
        /// 模型格式
        /// </summary>
        public string fileType { get; set; }
        public int ifDrop { get; set; }
        public DateTime? dropTime { get; set; }
        public long? dropBy { get; set; }
        public List<ModelTreeEntity> childTreeModel { get; set; }

        /// <summary>
        /// 是否是模型节点
        /// </summary>
        public bool ReadIsModeNode()
        {
            // Only nodeType 1 counts as a model node; any other value, including the default 0,
            // does not.
            return nodeType == 1;
        }
    }
}
