/*
 * An RGB colour as three int channels, with equality against another IRGB.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface IRGB
    {
        int Red { get; set; }
        int Green { get; set; }
        int Blue { get; set; }

        bool Equals(IRGB other);
    }
}
