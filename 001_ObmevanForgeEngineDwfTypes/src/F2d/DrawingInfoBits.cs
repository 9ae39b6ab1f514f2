/*
 * Flag values that mark drawing-info parts; they combine with bitwise OR.
 */
using System;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d
{
    [Flags]
    public enum DrawingInfoBits
    {
        None = 0,

        NamedViewList = 0x0200,
        Units = 0x0400
    }
}
