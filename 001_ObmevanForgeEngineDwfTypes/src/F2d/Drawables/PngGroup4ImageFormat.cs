/*
 * Image formats whose values are OpCode constants, so casting a member to int yields its opcode.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables
{
    public enum PngGroup4ImageFormat
    {
        Group4X_Mapped = OpCode.WD_IMAGE_GROUP4X_MAPPED_EXT_OPCODE, // 0x0D,
        Group4 = OpCode.WD_IMAGE_GROUP4_BITONAL_EXT_OPCODE, // 0x09,
        PNG = OpCode.WD_IMAGE_PNG_EXT_OPCODE // 0x0c,
    }
}
