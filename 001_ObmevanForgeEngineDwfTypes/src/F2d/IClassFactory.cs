/*
 * Declares the factory that builds every F2d object the rest of the code works with, extending the
 * Props factory; IContext exposes it as ClassFactory. The results feed into one another. Logical
 * points from CreateLogicalPoint or CreateLogicalPointArray become boxes, polylines, polygons,
 * contour sets, images and text. A color map from CreateColorMap serves indexed colors and images.
 * A contour set defines a viewport, a logical box defines a named view, and a paper from
 * CreatePaper defines a section. Attribute creators return the types that IRendition holds.
 */
using System.Collections.Generic;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.FontOptions;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.LineStyleOptions;
using Obmevan.ForgeEngine.Dwf.Types.F2d.DrawingInfos;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;
using Obmevan.ForgeEngine.Dwf.Types.Props;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d
{
    public interface IClassFactory : Obmevan.ForgeEngine.Dwf.Types.Props.IClassFactory
    {
        #region Miscs

        /// <summary>
        /// The paper argument is the kind of object CreatePaper builds.
        /// </summary>
        ISection CreateSection(string title, int plotOrder, IPaper paper);

        /// <summary>
        /// Takes the same six values that IPaper exposes as properties.
        /// </summary>
        IPaper CreatePaper(double width, double height, PaperUnits units, uint color, double[] clip, bool show);

        /// <param name="name">Friendly name for the layer state.</param>
        ILayerState CreateLayerState(string name);

        /// <summary>
        /// The type defaults to PropertyDataType.String and units to null, so simple text
        /// properties need only a name, value and category.
        /// </summary>
        IProperty CreatePropery(string name, string value, string category, PropertyDataType type = PropertyDataType.String, string units = null);

        ISimpleProperty CreateSimplePropery(string name, string value, string category);

        /// <summary>
        /// Both corners are logical points, for example from CreateLogicalPoint.
        /// </summary>
        ILogicalBox CreateLogicalBox(ILogicalPoint min, ILogicalPoint max);

        ILogicalPoint CreateLogicalPoint();

        IList<ILogicalPoint> CreateLogicalPointArray(int count);

        /// <summary>
        /// There are two overloads: one with no components and one with four int channels;
        /// CrateRGBA32Array takes a count.
        /// </summary>
        IRGBA32 CrateRGBA32();

        IRGBA32 CrateRGBA32(int red, int green, int blue, int alpha);

        IList<IRGBA32> CrateRGBA32Array(int count);

        IUrlItem CreateUrlItem(int index, string address, string friendlyName);

        /// <summary>
        /// The transform is passed as a raw double array.
        /// </summary>
        IMatrix CreateMatrix(double[] xform);

        /// <summary>
        /// The box argument is what CreateLogicalBox returns.
        /// </summary>
        INamedView CreateNamedView(ILogicalBox boundingBox, string name);

        #endregion

        #region DrawingInfos

        IUnits CreateUnits();

        #endregion

        #region Attributes

        /// <summary>
        /// Colors come either from direct RGB values or from an index into a map built by
        /// CreateColorMap.
        /// </summary>
        IColor CreateColor(int red, int green, int blue);

        IColor CreateColor(int index, IColorMap colorMap);

        IFill CreateFill(bool value);

        IVisibility CreateVisibility(bool value);

        IUrl CreateUrl();

        /// <summary>
        /// Sets the line weight for graphics objects
        /// </summary>
        /// <param name="value">The line weight in pixels</param>
        /// <returns></returns>
        ILineWeight CreateLineWeight(int value);

        ILineStyle CreateLineStyle();

        IMacroScale CreateMacroScale();

        IMacroIndex CreateMacroIndex();

        /// <summary>
        /// A layer pairs a layer number with a name.
        /// </summary>
        ILayer CreateLayer(int layerNum, string layerName);

        IColorMap CreateColorMap();

        ILinePattern CreateLinePattern();

        IProjection CreateProjection();

        IFont CreateFontEx();

        /// <summary>
        /// One overload takes an existing viewport. The other takes a name and a contour set, as
        /// built by CreateContourSet.
        /// </summary>
        IViewport CreateViewport(IViewport value);

        IViewport CreateViewport(string name, IContourSet contourSet);

        IDashPattern CreateDashPattern();

        IFillPattern CreateFillPattern();

        IMergeControl CreateMergeControl();

        IPenPattern CreatePenPattern();

        IFontExtension CreateFontExtension();

        /// <summary>
        /// Takes entity info from the Props types.
        /// </summary>
        IObjectNode CreateObjectNode(IEntityInfo entityInfo);

        ITextBackground CreateTextBackground();

        ITextHAlign CreateTextHAlign();

        ITextVAlign CreateTextVAlign();

        IDelineate CreateDelineate();

        IUserFillPattern CreateUserFillPattern();

        IUserHatchPattern CreateUserHatchPattern();

        IContrastColor CreateContrastColor();

        IAttributeUrl CreateAttributeUrl();

        #region LineStyleOptions

        /// <summary>
        /// Creates either anadapting or nonadapting pattern option
        /// </summary>
        /// <param name="value">Spcifies whether the pattern adapts at each vortex (if true) or not (if false ) </param>
        /// <returns></returns>
        ILineStyleOptionAdaptPatterns CreateLineStyleOptionAdaptPatterns(bool value);

        /// <summary>
        /// Dash caps and line caps each have start and end creators that take a CapStyle; joins
        /// take a JoinStyle.
        /// </summary>
        ILineStyleOptionDashEndCap CreateLineStyleOptionDashEndCap(CapStyle value);

        ILineStyleOptionDashStartCap CreateLineStyleOptionDashStartCap(CapStyle value);

        ILineStyleOptionLineEndCap CreateLineStyleOptionLineEndCap(CapStyle value);

        ILineStyleOptionLineJoin CreateLineStyleOptionLineJoin(JoinStyle value);

        ILineStyleOptionLineStartCap CreateLineStyleOptionLineStartCap(CapStyle value);

        ILineStyleOptionMiterAngle CreateLineStyleOptionMiterAngle(ushort value);

        ILineStyleOptionMiterLength CreateLineStyleOptionMiterLength(ushort value);

        /// <summary>
        /// The creator for pattern scale takes a double, while the miter creators above take ushort
        /// values.
        /// </summary>
        ILineStyleOptionPatternScale CreLineStyleOptionPatternScale(double value);

        #endregion LineStyleOptions

        #region FontOptions

        IFontOptionName CreateFontOptionName(string value);

        /// <summary>
        /// Charset, pitch and family each have an overload for the enum type and one for a raw int.
        /// </summary>
        IFontOptionCharset CreateFontOptionCharset(FontCharsetCode value);

        IFontOptionCharset CreateFontOptionCharset(int value);

        IFontOptionPitch CreateFontOptionPitch(FontPitchFlags value);

        IFontOptionPitch CreateFontOptionPitch(int value);

        IFontOptionFamily CreateFontOptionFamily(FontFamilyFlags value);

        IFontOptionFamily CreateFontOptionFamily(int value);

        /// <summary>
        /// One style option carries all three flags together.
        /// </summary>
        IFontOptionStyle CreateFontOptionStyle(bool bold, bool italic, bool underlined);

        IFontOptionHeight CreateFontOptionHeight(int value);

        IFontOptionRotation CreateFontOptionRotation(ushort value);

        IFontOptionWidthScale CreateFontOptionWidthScale(ushort value);

        IFontOptionSpacing CreateFontOptionSpacing(ushort value);

        IFontOptionOblique CreateFontOptionOblique(ushort value);

        IFontOptionFlags CreateFontOptionFlags(int value);

        #endregion FontOptions

        #endregion Attributes

        #region Drawables

        IPolyline CreatePolyline(IList<ILogicalPoint> points);

        /// <summary>
        /// This overload takes an offset and a size as well as the point list.
        /// </summary>
        IPolyline CreatePolyline(IList<ILogicalPoint> points, int offset, int size);

        IPolygon CreatePolygon(IList<ILogicalPoint> points);

        /// <summary>
        /// Outline and filled ellipses take the same parameters: center, major and minor axes,
        /// start and end values, and tilt.
        /// </summary>
        IOutlineEllipse CreateOutlineEllipse(ILogicalPoint position, int major, int minor, uint start, uint end, uint tilt);

        IFilledEllipse CreateFilledEllipse(ILogicalPoint position, int major, int minor, uint start, uint end, uint tilt);

        /// <summary>
        /// Both Gouraud creators pair a point list with an IRGBA32 list, such as one from
        /// CrateRGBA32Array.
        /// </summary>
        IGouraudPolytriangle CreateGouraudPolytriangle(IList<ILogicalPoint> points, IList<IRGBA32> colors);

        IGouraudPolyline CreateGouraudPolyline(IList<ILogicalPoint> points, IList<IRGBA32> colors);

        /// <summary>
        /// The raw pixel bytes come with their own size, a color map, two corner points and a dpi.
        /// The PNG/Group4 creator below differs only in its format enum.
        /// </summary>
        IImage CreateImage(ushort rows, ushort columns, ImageFormat format, int identifier, IColorMap colorMap, int dataSize, byte[] data, ILogicalPoint minCorner, ILogicalPoint maxCorner, int dpi);

        IPngGroup4Image CreatePngGroup4Image(ushort rows, ushort columns, PngGroup4ImageFormat format, int identifier, IColorMap colorMap, int dataSize, byte[] data, ILogicalPoint minCorner, ILogicalPoint maxCorner, int dpi);

        /// <summary>
        /// Takes an int counts array alongside one flat point list.
        /// </summary>
        IContourSet CreateContourSet(int[] counts, IList<ILogicalPoint> points);

        /// <summary>
        /// Creates a Text object
        /// </summary>
        /// <param name="position">The logical position of the text</param>
        /// <param name="text">Pointer to a text buffer</param>
        /// <param name="bounds">The text origin, left baseline point, and the right baseline point</param>
        /// <param name="overScorePositions">an array of integer indicating the distance from the left baseline
        /// where overscoring is supposed to occur.</param>
        /// <param name="underScorePositions">An array of integers indicating the distance from the left baseline
        /// were underscoring is supposed to occur</param>
        /// <returns></returns>
        IText CreateText(ILogicalPoint position, string text, IList<ILogicalPoint> bounds, IList<ushort> overScorePositions, IList<ushort> underScorePositions);

        #endregion Drawables

        #region Misc

        /// <summary>
        /// 建立面填充物件
        /// </summary>
        /// <returns></returns>
        IPolytriangleBuilder CreatePolytriangleBuilder();

        #endregion
    }
}
