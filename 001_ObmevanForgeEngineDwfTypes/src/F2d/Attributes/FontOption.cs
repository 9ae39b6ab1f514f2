/*
 * One bit per font field, combined with OR; for example, Charset|Style is 0x12.
 */
using System;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    [Flags]
    public enum FontOption
    {
        NoFields = 0x00000000,

        Name = 0x00000001,

        Charset = 0x00000002,

        Pitch = 0x00000004,

        Family = 0x00000008,

        Style = 0x00000010,

        Height = 0x00000020,

        Rotation = 0x00000040,

        WidthScale = 0x00000080,

        Spacing = 0x00000100,

        Oblique = 0x00000200,

        Flags = 0x00000400,

        /// <summary>
        /// AllFields sets all sixteen low bits, which is more than the eleven named fields use.
        /// </summary>
        AllFields = 0x0000FFFF
    }
}
