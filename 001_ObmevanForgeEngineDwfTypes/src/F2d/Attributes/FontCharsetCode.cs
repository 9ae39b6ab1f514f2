/*
 * Names font character-set codes. The values are sparse, so casting a byte that is not listed
 * gives an unnamed enum value rather than an error.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    /**
     * @see http://msdn.microsoft.com/en-us/library/windows/desktop/dd145037
     */
    public enum FontCharsetCode
    {
        ANSI = 0,
        DEFAULT = 1,
        SYMBOL = 2,
        MAC = 77,
        UNICODE = 87,

        /// <summary>
        /// In hex, 0x80 is 128, so it falls between UNICODE (87) and HANGEUL (129).
        /// </summary>
        SHIFTJIS = 0x80,
        HANGEUL = 129,
        JOHAB = 130,
        GB2312 = 134,
        CHINESEBIG5 = 136,
        GREEK = 161,
        TURKISH = 162,
        VIETNAMESE = 163,
        HEBREW = 177,
        ARABIC = 178,
        BALTIC = 186,
        RUSSIAN = 204,
        THAI = 222,
        EASTEUROPE = 238,
        OEM = 255,
    }
}
