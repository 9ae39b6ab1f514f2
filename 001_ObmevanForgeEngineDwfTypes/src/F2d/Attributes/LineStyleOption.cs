/*
 * One bit per line-style option, nine in all from 0x001 to 0x100, combined with OR; for example,
 * LINE_JOIN|MITER_ANGLE is 0x50.
 */
using System;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    [Flags]
    public enum LineStyleOption
    {
        NONE = 0x00000000,

        ADAPT_PATTERNS = 0x00000001,

        DASH_END_CAP = 0x00000002,

        DASH_START_CAP = 0x00000004,

        LINE_END_CAP = 0x00000008,

        LINE_JOIN = 0x00000010,

        LINE_START_CAP = 0x00000020,

        MITER_ANGLE = 0x00000040,

        MITER_LENGTH = 0x00000080,

        PATTERN_SCALE = 0x00000100
    }
}
