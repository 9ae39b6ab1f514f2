// Stand-in for the maker's SVF authoring library (Obmevan.ForgeAuthor), which can't be had here: a fragment's material.
using Obmevan.ForgeEngine.Types.Geometry;

namespace Obmevan.ForgeAuthor.Svf.Types
{
    public class Material
    {
        public Vector3D Color { get; set; } = new Vector3D(1, 1, 1);
        public double Transparent { get; set; }
        public double Reflectivity { get; set; }
    }
}
