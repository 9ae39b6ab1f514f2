/*
 * Triangle-mesh drawable exposing a flat double array of point coordinates, a uint index array,
 * and a read-only bounding box.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables
{
    public interface IPolytriangle : IDrawable
    {
        double[] Points { get; }
        uint[] Indices { get; }
        ILogicalBox BoundingBox { get; }
    }
}
