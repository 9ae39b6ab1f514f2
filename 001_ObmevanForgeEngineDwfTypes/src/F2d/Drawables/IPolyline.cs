/*
 * Polyline drawable that is also a point set and exposes a read-only bounding box.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables
{
    public interface IPolyline : IDrawable, IPointSet
    {
        ILogicalBox BoundingBox { get; }
    }
}
