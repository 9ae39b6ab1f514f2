/*
 * Paper measurement units: millimeters is 0, inches 1, and unknown 2.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d
{
    public enum PaperUnits
    {
        eMillimeters = 0,
        eInches,
        eUnknown,
    }
}
