/*
 * Lists the numbered options for 2D drawing export, from export mode to generating a thumbnail.
 */
namespace ZenlaVia.Core.Model.ModelTrans.Dwg
{
    using System;

    [Serializable]
    public enum FeatureType
    {
        ExportMode2D = 0,
        ExportMode3D = 1,
        IncludeInvisibleLayers = 2,
        IncludeLayouts = 3,
        GenerateModelsDb = 4,
        GenerateThumbnail = 5
    }
}
