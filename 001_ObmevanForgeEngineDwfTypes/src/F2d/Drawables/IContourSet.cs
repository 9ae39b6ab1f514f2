/*
 * Drawable set of contours, held as a list of integer counts beside one flat list of logical
 * points.
 */
using System.Collections.Generic;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables
{
    public interface IContourSet : IDrawable
    {
        IList<int> Counts { get; set; }
        IList<ILogicalPoint> Points { get; set; }
    }
}
