/*
 * Box defined by two logical points. It can be cloned, compared, and merged with another box, a
 * point, or raw x,y coordinates.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface ILogicalBox
    {
        ILogicalPoint Min { get; set; }
        ILogicalPoint Max { get; set; }
        bool Equals(ILogicalBox other);
        ILogicalBox Clone();
        void Merge(ILogicalBox box);
        void Merge(ILogicalPoint point);
        void Merge(double x, double y);
    }
}
