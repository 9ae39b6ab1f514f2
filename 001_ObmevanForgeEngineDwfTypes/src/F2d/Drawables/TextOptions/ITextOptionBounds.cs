/*
 * Text option carrying a settable list of logical points, used by IText.Bounds.
 */
using System.Collections.Generic;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables.TextOptions
{
    public interface ITextOptionBounds : IOptions
    {
        IList<ILogicalPoint> Bounds { get; set; }
    }
}
