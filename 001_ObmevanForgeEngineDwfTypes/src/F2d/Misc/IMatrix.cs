/*
 * Matrix of doubles reachable by row and column, by a single index, or as an Elements array. It
 * also offers Identity and Set.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface IMatrix
    {
        bool Equals(IMatrix other);
        void Identity();
        double this[int row, int col] { get; set; }
        double this[int index] { get; set; }
        void Set(IMatrix matrix);
        double[] Elements { get; }
    }
}
