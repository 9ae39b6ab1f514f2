// Stand-in for the maker's engine (Obmevan.ForgeEngine), which can't be had here:
// the Revit export options the Revit add-in sets (same values as ZenlaVia.Core's FeatureType).
namespace Obmevan.ForgeEngine.Common.Formats.Svf.Revit
{
    [System.Serializable]
    public enum FeatureType
    {
        ExcludeProperties = 0,
        ExcludeTexture = 1,
        ExcludeLines = 2,
        ExcludePoints = 3,
        OnlySelected = 5,
        GenerateModelsDb = 11,
        GenerateThumbnail = 12,
    }
}
