/*
 * Font attribute built from eleven separately typed option objects, one for each named FontOption
 * field, plus a Fields bit set of FontOption values.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.FontOptions;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface IFont : IAttribute
    {
        bool Equals(IFont other);
        IFontOptionName Name { get; set; }
        IFontOptionCharset Charset { get; set; }
        IFontOptionPitch Pitch { get; set; }
        IFontOptionFamily Family { get; set; }
        IFontOptionStyle Style { get; set; }
        IFontOptionHeight Height { get; set; }
        IFontOptionRotation Rotation { get; set; }
        IFontOptionWidthScale WidthScale { get; set; }
        IFontOptionSpacing Spacing { get; set; }
        IFontOptionOblique Oblique { get; set; }
        IFontOptionFlags Flags { get; set; }

        /// <summary>
        /// Unlike ILineStyle.Fields, this is settable. Its bits share names with the option
        /// properties above; for example, Name|Height is 0x21.
        /// </summary>
        FontOption Fields { get; set; }
    }
}
