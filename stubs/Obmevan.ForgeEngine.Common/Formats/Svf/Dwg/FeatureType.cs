// Stand-in for the maker's engine (Obmevan.ForgeEngine.Common), which can't be had here:
// the DWG export options, with the members ZenlaVia.Core and RenreVia read.
namespace Obmevan.ForgeEngine.Common.Formats.Svf.Dwg
{
    [System.Serializable]
    public enum FeatureType
    {
        export2D,
        export3D,
        generateLeaflet,
        includeInvisibleLayers,
        includeLayouts,
        generateModelsDb,
        generateThumbnail,
        Geometry,
        Html,
        Fonts,
        Attribute,
        Text,
        Plugin,
        Database
    }
}
