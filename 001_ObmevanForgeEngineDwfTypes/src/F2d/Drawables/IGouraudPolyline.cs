using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables
{
    /// <summary>
    /// Open shape whose colour blends between the colours of its points.
    /// </summary>
    public interface IGouraudPolyline : IDrawable, IGouraudPointSetData
    {
    }
}
