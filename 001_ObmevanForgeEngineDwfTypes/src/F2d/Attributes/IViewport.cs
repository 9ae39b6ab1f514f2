/*
 * Viewport attribute combining a name, a contour-set outline and units, all settable, and compared
 * by a typed Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables;
using Obmevan.ForgeEngine.Dwf.Types.F2d.DrawingInfos;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface IViewport : IAttribute
    {
        bool Equals(IViewport other);
        string Name { get; set; }
        IContourSet Contour { get; set; }
        IUnits Units { get; set; }
    }
}
