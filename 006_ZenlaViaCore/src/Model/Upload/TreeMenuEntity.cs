/*
 * Serializable menu tree node with id, name, parent links and flags, plus nested submenus and the
 * LvmNodeEntity models under it.
 */
using System;
using System.Collections.Generic;

namespace ZenlaVia.Core.Model.Upload
{
    [Serializable]
    public class TreeMenuEntity
    {
        public int id { get; set; }
        public string name { get; set; }
        public string cost { get; set; }
        public string list { get; set; }
        public bool parent { get; set; }
        public int parentId { get; set; }
        public bool root { get; set; }
        public List<TreeMenuEntity> subTreeMenu { get; set; }
        public List<LvmNodeEntity> subLvmNodes {  get; set; }



    }
}
