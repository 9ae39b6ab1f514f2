/*
 * Same members as IImage except Format, which takes PngGroup4ImageFormat values. The rows,
 * columns, data and corners are declared the same way.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables
{
    public interface IPngGroup4Image : IDrawable
    {
        /// <summary>
        /// Rows and Columns are ushort, so each is at most 65535.
        /// </summary>
        ushort Rows { get; set; }
        ushort Columns { get; set; }
        PngGroup4ImageFormat Format { get; set; }
        int Identifier { get; set; }
        int Dpi { get; set; }
        IColorMap ColorMap { get; set; }
        int DataSize { get; set; }
        byte[] Data { get; set; }
        ILogicalPoint MinCorner { get; set; }
        ILogicalPoint MaxCorner { get; set; }
    }
}
