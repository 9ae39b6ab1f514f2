/*
 * Text option holding a settable list of ushort positions, used for IText underscores.
 */
using System.Collections.Generic;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables.TextOptions
{
    public interface ITextOptionUnderscore : IOptions
    {
        IList<ushort> Positions { get; set; }
    }
}
