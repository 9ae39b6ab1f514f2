// Stand-in for the maker's SVF authoring library (Obmevan.ForgeAuthor), which can't be had here:
// a piece of geometry of a node (its mesh named by Geometry), placed by Transform, drawn with Material.
using System.Collections.Generic;
using System.Linq;
using Obmevan.ForgeAuthor.Svf.Types;
using Obmevan.ForgeEngine.Types.Geometry;

namespace Obmevan.ForgeAuthor.Svf
{
    public class SvfFragment
    {
        public string Geometry { get; set; }
        public Transform Transform { get; set; } = new Transform();
        public Material Material { get; set; }

        public SvfFragment Clone(Transform transform)
        {
            return new SvfFragment { Geometry = Geometry, Material = Material, Transform = transform == null ? Transform : transform.Multiply(Transform) };
        }
    }

    public class SvfFragmentCollection : List<SvfFragment>
    {
        /// <summary>
        /// With SvfDocument.EnabledAdvancedMeshCompare the fragments are compared by mesh and placement,
        /// else only the same collection is equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (ReferenceEquals(this, obj))
                return true;
            var other = obj as SvfFragmentCollection;
            if (other == null || !SvfDocument.EnabledAdvancedMeshCompare || other.Count != Count)
                return false;
            return this.Zip(other, (a, b) => a.Geometry == b.Geometry && Equals(a.Transform, b.Transform)).All(x => x);
        }

        public override int GetHashCode()
        {
            return Count;
        }
    }
}
