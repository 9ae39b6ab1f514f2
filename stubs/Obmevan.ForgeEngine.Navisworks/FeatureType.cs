// Stand-in for the maker's engine (Obmevan.ForgeEngine), which can't be had here:
// the Navisworks export options and output kinds the Navisworks plug-in sets.
namespace Obmevan.ForgeEngine.Common.Formats.Svf.Navisworks
{
    [System.Serializable]
    public enum FeatureType
    {
        ExcludeProperties,
        ExcludeTexture,
        ExcludeLines,
        ExcludePoints,
        ExcludeUnselected,
        GenerateElementData,
        GenerateModelsDb,
        GenerateThumbnail
    }

    public enum ExportType
    {
        Svf,
        Svfzip
    }
}
