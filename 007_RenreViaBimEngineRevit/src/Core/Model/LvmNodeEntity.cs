/*
 * A serializable record of plain auto-properties for one node, holding ids, owner, timestamps and
 * URLs as received; it has no behavior of its own, and TreeNodeDataEntity.Init marks any instance
 * it receives as a model node.
 */
using System;

namespace RenreVia.BimEngine.Revit.Core.Model
{
    /// <summary>
    /// 字典 树菜单结构
    /// </summary>
    [Serializable]
    public class LvmNodeEntity
    {
        #region model 字段
        public int id { get; set; }
        public int modelVersion { get; set; }

        public string name { get; set; }

        public string project { get; set; }

        public string treeid { get; set; }

        public string url { get; set; }

        public string tdurl { get; set; }

        public string userid { get; set; }

        public string username { get; set; }

        /// <summary>
        /// Creation and modification times are kept as raw strings, so no date parsing or checking
        /// happens here.
        /// </summary>
        public string createtime { get; set; }

        public string modifytime { get; set; }

        /// <summary>
        /// get modified urlFirstPart - GUID;
        /// </summary>
        public string urlFirstPart { get; set; }
        #endregion
    }
}
