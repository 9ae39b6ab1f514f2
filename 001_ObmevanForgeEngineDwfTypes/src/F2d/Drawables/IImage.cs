/*
 * Raster image drawable. It has ushort row and column counts, an ImageFormat whose values are
 * OpCode constants, an identifier, DPI, a color map, raw bytes with a separate size field, and two
 * corner points.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables
{
    public interface IImage : IDrawable
    {
        ushort Rows { get; set; }
        ushort Columns { get; set; }
        ImageFormat Format { get; set; }
        int Identifier { get; set; }
        int Dpi { get; set; }
        IColorMap ColorMap { get; set; }
        int DataSize { get; set; }
        byte[] Data { get; set; }
        ILogicalPoint MinCorner { get; set; }
        ILogicalPoint MaxCorner { get; set; }
    }
}
