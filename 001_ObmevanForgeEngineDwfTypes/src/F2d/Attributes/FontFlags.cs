/*
 * Font family and pitch flags. Mask with BITS before comparing, because family values share bits:
 * MODERN 0x30 is ROMAN|SWISS.
 */
using System;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    [Flags]
    public enum FontFamilyFlags
    {
        /// <summary>
        /// Example: 0x32 &amp; 0x70 gives MODERN, and 0x32 &amp; 0x03 gives VARIABLE.
        /// </summary>
        UNKNOWN = 0x00,
        ROMAN = 0x10,
        SWISS = 0x20,
        MODERN = 0x30,
        SCRIPT = 0x40,
        DECORATIVE = 0x50,
        BITS = 0x70
    }

    [Flags]
    public enum FontPitchFlags
    {
        DEFAULT = 0x00,
        FIXED = 0x01,
        VARIABLE = 0x02,
        BITS = 0x03
    }
}
