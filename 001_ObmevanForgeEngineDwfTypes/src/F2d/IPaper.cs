/*
 * Describes the paper that CreatePaper builds and that CreateSection takes.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d
{
    public interface IPaper
    {
        double Width { get; set; }

        double Height { get; set; }

        PaperUnits Units { get; set; }

        uint Color { get; set; }

        double[] Clip { get; set; }

        bool Show { get; set; }
    }
}
