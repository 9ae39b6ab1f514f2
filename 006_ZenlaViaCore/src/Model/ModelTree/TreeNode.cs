/*
 * A named node with display text whose children sit in a dictionary keyed by string, so trees are
 * built by nesting. The Nodes getter creates an empty dictionary on first read, and again after
 * null is assigned.
 */
using System.Collections.Generic;

namespace ZenlaVia.Core.Model.ModelTree
{
    public class TreeNode
    {

        /// <summary>
        /// 节点的名称
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// 节点的显示名称
        /// </summary>
        public string Text { get; set; }

        private Dictionary<string, TreeNode> nodes; 

        /// <summary>
        /// 包含的子节点
        /// </summary>
        public Dictionary<string, TreeNode> Nodes
        {
            get
            { 
                if (nodes == null)
                {
                    nodes = new Dictionary<string, TreeNode>();
                }
                return nodes;
            }
            set
            {
                nodes = value;
            }
        }
    }
}
