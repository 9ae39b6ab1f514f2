/*
 * Line cap styles numbered from zero: Butt is 0 through Diamond at 3, Count is 4, and Undefined is
 * -1.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public enum CapStyle
    {
        Butt = 0,
        Square,
        Round,
        Diamond,
        Count,
        Undefined = -1
    }
}
