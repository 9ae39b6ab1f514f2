/*
 * One bit per attribute kind; this is the type of IAttribute.RenditionId. A set of kinds is their
 * OR; for example, Color|Font is 0x1001.
 */
using System;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d
{
    [Flags]
    public enum RenditionBits : int
    {
        None = 0x00000000,

        Color = 0x00000001,

        Fill = 0x00000002,

        Visibility = 0x00000004,

        Url = 0x00000008,

        LineWeight = 0x00000010,

        LineStyle = 0x00000020,

        MacroScale = 0x00000040,

        MacroIndex = 0x00000080,

        Layer = 0x00000100,

        ColorMap = 0x00000200,

        LinePattern = 0x00000400,

        Projection = 0x00000800,

        Font = 0x00001000,

        Viewport = 0x00002000,

        CodePage = 0x00004000,

        DashPattern = 0x00008000,

        FillPattern = 0x00010000,

        MergeControl = 0x00020000,

        /// <summary>
        /// No member uses 0x40000, so from here on the bit position is one more than the member's
        /// order. Don't derive a bit from a member's ordinal.
        /// </summary>
        PenPattern = 0x00080000,

        FontExtension = 0x00100000,

        ObjectNode = 0x00200000,

        TextBackground = 0x00400000,

        TextHAlign = 0x00800000,

        TextVAlign = 0x01000000,

        Delineate = 0x02000000,

        UserFillPattern = 0x04000000,

        UserHatchPattern = 0x08000000,

        ContrastColor = 0x10000000,

        /// <summary>
        /// The highest used bit is bit 29; no member uses bits 30 or 31 of this int.
        /// </summary>
        AttributeUrl = 0x20000000,
    }
}
