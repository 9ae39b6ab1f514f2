/*
 * Font flags option holding a raw int value, with typed equality.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.FontOptions
{
    public interface IFontOptionFlags : IOptions<int>
    {
        bool Equals(IFontOptionFlags other);
    }
}
