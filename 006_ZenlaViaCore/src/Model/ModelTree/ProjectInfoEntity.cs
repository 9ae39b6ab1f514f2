/*
 * Serializable project identity with a numeric id and a name.
 */
using System;

namespace ZenlaVia.Core.Model.ModelTree
{
    [Serializable]
    public class ProjectInfoEntity
    {
        public int id { get; set; }
        public string name { get; set; }
    }
}
