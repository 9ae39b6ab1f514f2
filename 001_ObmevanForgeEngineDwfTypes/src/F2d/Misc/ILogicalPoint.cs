/*
 * Two-dimensional point with double coordinates, typed equality and a Clone method.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface ILogicalPoint
    {
        double X { get; set; }
        double Y { get; set; }
        bool Equals(ILogicalPoint other);
        ILogicalPoint Clone();
    }
}
