using System;

namespace RenreVia.BimEngine.Revit.Core.Model
{
    /// <summary>
    /// projectinfo entity
    /// </summary>
    [Serializable]
    public class ProjectInfoEntity
    {
        /// <summary>
        /// id
        /// </summary>
        public int id { get; set; }

        /// <summary>
        /// name
        /// </summary>
        public string name { get; set; }
    }
}
