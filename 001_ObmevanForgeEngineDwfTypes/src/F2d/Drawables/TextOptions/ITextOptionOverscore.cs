/*
 * Text option holding a settable list of ushort positions, used for IText overscores.
 */
using System.Collections.Generic;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables.TextOptions
{
    public interface ITextOptionOverscore : IOptions
    {
        IList<ushort> Positions { get; set; }
    }
}
