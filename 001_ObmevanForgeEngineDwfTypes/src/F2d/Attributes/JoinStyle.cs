/*
 * Line join styles numbered from zero: Miter is 0 through Diamond at 3, Count is 4, and Undefined
 * is -1.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public enum JoinStyle
    {
        Miter = 0,
        Bevel,
        Round,
        Diamond,
        Count,
        Undefined = -1
    }
}
