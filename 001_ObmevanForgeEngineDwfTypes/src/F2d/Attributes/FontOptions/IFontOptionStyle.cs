/*
 * Font style option with separate Bold, Italic and Underlined switches. Unlike the other font
 * options, it has no typed Value.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.FontOptions
{
    public interface IFontOptionStyle : IOptions
    {
        bool Equals(IFontOptionStyle other);
        bool Bold { get; set; }
        bool Italic { get; set; }
        bool Underlined { get; set; }
    }
}
