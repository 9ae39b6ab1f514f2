// Stand-in for the maker's SVF authoring library (Obmevan.ForgeAuthor), which can't be had here: one node of the model tree.
using System.Collections.Generic;
using Newtonsoft.Json;
using Obmevan.ForgeEngine.Types.Geometry;

namespace Obmevan.ForgeAuthor.Svf
{
    public class SvfNode
    {
        public SvfNode()
        {
            Children = new SvfNodeCollection(this);
        }

        /// <summary>dbId of the node in its document.</summary>
        public int Id { get; set; }
        public string Name { get; set; }
        public string ExternalId { get; set; }
        public SvfFragmentCollection Fragments { get; set; } = new SvfFragmentCollection();
        public SvfNodeCollection Children { get; }

        [JsonIgnore]
        public SvfNode Parent { get; internal set; }

        [JsonIgnore]
        internal SvfDocument Document { get; set; }
    }

    public class SvfNodeCollection : List<SvfNode>
    {
        private readonly SvfNode owner;

        internal SvfNodeCollection(SvfNode owner)
        {
            this.owner = owner;
        }

        public SvfNode CreateNode()
        {
            var node = new SvfNode { Parent = owner, Document = owner.Document };
            node.Id = owner.Document?.NextId() ?? 0;
            Add(node);
            return node;
        }

        /// <summary>
        /// Copies a node of any document under the owner, its fragments placed by transform, with its children when deep.
        /// </summary>
        public SvfNode ImportNode(SvfNode source, Transform transform = null, bool deep = true)
        {
            var node = CreateNode();
            node.Name = source.Name;
            node.ExternalId = source.ExternalId;
            foreach (var fragment in source.Fragments)
                node.Fragments.Add(fragment.Clone(transform));
            if (deep)
            {
                foreach (var child in source.Children)
                    node.Children.ImportNode(child, transform, true);
            }
            return node;
        }
    }
}
