namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables
{
    /// <summary>
    /// Values equal the opcode constants, so a format can be cast to and from its opcode.
    /// </summary>
    public enum ImageFormat
	{
		Bitonal_Mapped = OpCode.WD_IMAGE_BITONAL_MAPPED_EXT_OPCODE, // 0x02,
		Group3X_Mapped = OpCode.WD_IMAGE_GROUP3X_MAPPED_EXT_OPCODE, // 0x03,
		Indexed = OpCode.WD_IMAGE_INDEXED_EXT_OPCODE, // 0x04,
		Mapped = OpCode.WD_IMAGE_MAPPED_EXT_OPCODE, // 0x05,
		RGB = OpCode.WD_IMAGE_RGB_EXT_OPCODE, // 0x06, // 24 bit uncompressed
		RGBA = OpCode.WD_IMAGE_RGBA_EXT_OPCODE, // 0x07, // 32 bit uncompressed
		JPEG = OpCode.WD_IMAGE_JPEG_EXT_OPCODE // 0x08,
	}
}
