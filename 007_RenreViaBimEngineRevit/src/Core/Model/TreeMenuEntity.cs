using System;
using System.Collections.Generic;

namespace RenreVia.BimEngine.Revit.Core.Model
{
    /// <summary>
    /// 字典 树菜单结构
    /// </summary>
    [Serializable]
    public class TreeMenuEntity
    {
        /// <summary>
        /// id
        /// </summary>
        public int id { get; set; }

        /// <summary>
        /// 名称
        /// </summary>
        public string name { get; set; }

        /// <summary>
        /// 花销
        /// </summary>
        public string cost { get; set; }

        /// <summary>
        /// 列表
        /// </summary>
        public string list { get; set; }

        /// <summary>
        /// 父节点
        /// </summary>
        public bool parent { get; set; }

        /// <summary>
        /// parentid
        /// </summary>
        public int parentId { get; set; }

        /// <summary>
        /// root
        /// </summary>
        public bool root { get; set; }

        /// <summary>
        /// sub树朵=菜单
        /// </summary>
        public List<TreeMenuEntity> subTreeMenu { get; set; }

        /// <summary>
        /// sublvmnode
        /// </summary>
        public List<LvmNodeEntity> subLvmNodes { get; set; }
    }
}
