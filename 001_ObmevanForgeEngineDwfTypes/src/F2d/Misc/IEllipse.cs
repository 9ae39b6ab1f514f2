/*
 * Ellipse drawable with a position, integer major and minor axes, and unsigned start, end and tilt
 * values.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface IEllipse : IDrawable
    {
        ILogicalPoint Position { get; set; }
        int Major { get; set; }
        int Minor { get; set; }
        uint Start { get; set; }
        uint End { get; set; }
        uint Tilt { get; set; }
    }
}
