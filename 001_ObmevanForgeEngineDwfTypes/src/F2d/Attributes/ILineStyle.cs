/*
 * Line-style attribute built from nine typed option objects, whose names match the nine
 * LineStyleOption bits, plus a read-only Fields mask.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.LineStyleOptions;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface ILineStyle : IAttribute
    {
        bool Equals(ILineStyle other);
        ILineStyleOptionAdaptPatterns AdaptPatterns { get; set; }
        ILineStyleOptionDashEndCap DashEndCap { get; set; }
        ILineStyleOptionDashStartCap DashStartCap { get; set; }
        ILineStyleOptionLineEndCap LineEndCap { get; set; }
        ILineStyleOptionLineJoin LineJoin { get; set; }
        ILineStyleOptionLineStartCap LineStartCap { get; set; }
        ILineStyleOptionMiterAngle MiterAngle { get; set; }
        ILineStyleOptionMiterLength MiterLength { get; set; }
        ILineStyleOptionPatternScale PatternScale { get; set; }

        /// <summary>
        /// Get-only LineStyleOption bit set; for example, DASH_END_CAP|DASH_START_CAP gives 0x06.
        /// </summary>
        LineStyleOption Fields { get; }
    }
}
