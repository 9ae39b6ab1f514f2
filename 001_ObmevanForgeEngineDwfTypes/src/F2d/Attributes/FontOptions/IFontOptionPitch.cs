/*
 * Font pitch option holding a FontPitchFlags value, compared by a typed Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.FontOptions
{
    public interface IFontOptionPitch : IOptions<FontPitchFlags>
    {
        bool Equals(IFontOptionPitch other);
    }
}
