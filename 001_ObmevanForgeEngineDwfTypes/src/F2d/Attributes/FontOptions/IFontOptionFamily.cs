/*
 * Font-family option holding a FontFamilyFlags value, compared by a typed Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.FontOptions
{
    public interface IFontOptionFamily : IOptions<FontFamilyFlags>
    {
        bool Equals(IFontOptionFamily other);
    }
}
