/*
 * Declares the current rendering state. It holds one property for each attribute kind, each of an
 * interface type that IClassFactory creates, together with drawing info and the URL lookup list.
 * Sync takes a section and a RenditionBits value, whose default is None, and Reset takes a bool.
 */
using System.Collections.Generic;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes;
using Obmevan.ForgeEngine.Dwf.Types.F2d.DrawingInfos;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d
{
    /// <summary>
    /// 渲染器
    /// </summary>
    public interface IRendition
    {
        /// <summary>
        /// 绘图信息
        /// </summary>
        IDrawingInfo DrawingInfo { get; }

        /// <summary>
        /// Gets the link associated with the current URL reference.
        /// </summary>
        IList<IUrlItem> UrlLookupList { get; }

        /// <summary>
        /// Updates the section with the rendition's current state
        /// </summary>
        /// <param name="file"></param>
        /// <param name="required"></param>
        void Sync(ISection file, RenditionBits required = RenditionBits.None);

        void Reset(bool init);

        /// <summary>
        /// Each attribute property has a matching IClassFactory creator, such as CreateColor for
        /// Color or CreateFill for Fill, so new values are built there and assigned here.
        /// </summary>
        IColor Color { get; set; }

        IFill Fill { get; set; }

        IVisibility Visibility { get; set; }

        IUrl Url { get; set; }

        ILineWeight LineWeight { get; set; }

        ILineStyle LineStyle { get; set; }

        IMacroScale MacroScale { get; set; }

        IMacroIndex MacroIndex { get; set; }

        ILayer Layer { get; set; }

        IColorMap ColorMap { get; set; }

        ILinePattern LinePattern { get; set; }

        IProjection Projection { get; set; }

        IFont Font { get; set; }

        IViewport Viewport { get; set; }

        IDashPattern DashPattern { get; set; }

        IFillPattern FillPattern { get; set; }

        IMergeControl MergeControl { get; set; }

        IPenPattern PenPattern { get; set; }

        IFontExtension FontExtension { get; set; }

        IObjectNode ObjectNode { get; set; }

        ITextBackground TextBackground { get; set; }

        ITextHAlign TextHAlign { get; set; }

        ITextVAlign TextVAlign { get; set; }

        IDelineate Delineate { get; set; }

        IUserFillPattern UserFillPattern { get; set; }

        IUserHatchPattern UserHatchPattern { get; set; }

        IContrastColor ContrastColor { get; set; }

        IAttributeUrl AttributeUrl { get; set; }
    }
}
