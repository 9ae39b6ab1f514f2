/*
 * Font name option holding a string value, with typed equality.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.FontOptions
{
    public interface IFontOptionName : IOptions<string>
    {
        bool Equals(IFontOptionName other);
    }
}
