/*
 * Ten image opcode constants that serve as the values of the ImageFormat and PngGroup4ImageFormat
 * members. Changing a constant here also changes the value of the matching enum member.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d
{
    public static class OpCode
    {
        public const int WD_IMAGE_BITONAL_MAPPED_EXT_OPCODE = 0x02;
        public const int WD_IMAGE_GROUP3X_MAPPED_EXT_OPCODE = 0x03;
        public const int WD_IMAGE_INDEXED_EXT_OPCODE = 0x04;
        public const int WD_IMAGE_MAPPED_EXT_OPCODE = 0x05;
        public const int WD_IMAGE_RGB_EXT_OPCODE = 0x06;
        public const int WD_IMAGE_RGBA_EXT_OPCODE = 0x07;
        public const int WD_IMAGE_JPEG_EXT_OPCODE = 0x08;
        public const int WD_IMAGE_GROUP4_BITONAL_EXT_OPCODE = 0x09;
        /// <summary>
        /// No constant here uses 0x0A or 0x0B.
        /// </summary>
        public const int WD_IMAGE_PNG_EXT_OPCODE = 0x0C;

        public const int WD_IMAGE_GROUP4X_MAPPED_EXT_OPCODE = 0x0D;
    }
}
