/*
 * Font oblique option holding a ushort value, compared by a typed Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.FontOptions
{
    public interface IFontOptionOblique : IOptions<ushort>
    {
        bool Equals(IFontOptionOblique other);
    }
}
