/*
 * An RGBA colour as four int channels, alpha included, comparable for equality with another
 * IRGBA32.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface IRGBA32
    {
        int Red { get; set; }
        int Green { get; set; }
        int Blue { get; set; }
        int Alpha { get; set; }

        bool Equals(IRGBA32 other);
    }
}
