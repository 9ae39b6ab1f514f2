/*
 * Font-charset option holding a FontCharsetCode value, compared by a typed Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.FontOptions
{
    public interface IFontOptionCharset : IOptions<FontCharsetCode>
    {
        bool Equals(IFontOptionCharset other);
    }
}
