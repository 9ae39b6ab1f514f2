/*
 * Font height option holding an int value, with typed equality.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.FontOptions
{
    public interface IFontOptionHeight : IOptions<int>
    {
        bool Equals(IFontOptionHeight other);
    }
}
