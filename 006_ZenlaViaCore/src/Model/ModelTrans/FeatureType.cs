/*
 * Numbers the export options for model translation, such as leaving out properties, textures,
 * lines or points, choosing levels and views, and generating data or thumbnails.
 */
namespace ZenlaVia.Core.Model.ModelTrans
{
    using System;

    [Serializable]
    public enum FeatureType
    {
        /// <summary>
        /// The values run from 0 to 21 in steps of one rather than as powers of two, so they cannot
        /// be combined as bit flags. Changing a number changes what every stored or transmitted
        /// value means.
        /// </summary>
        ExcludeProperties = 0,
        ExcludeTexture = 1,
        ExcludeLines = 2,
        ExcludePoints = 3,
        UseLevelCategory = 4,
        OnlySelected = 5,
        GenerateElementData = 6,
        ExportGrids = 7,
        ExportRooms = 8,
        ConsolidateGroup = 9,
        Wireframe = 10,
        GenerateModelsDb = 11,
        GenerateThumbnail = 12,
        ConsolidateAssembly = 13,
        UseNwLevelCategory = 14,
        UseBoundLevelCategory = 15,
        UseCurrentViewport = 16,
        UseViewOverrideGraphic = 17,
        Export2DViewOnlySheet = 18,
        Export2DViewAll = 19,
        Gray = 20,
        UseBasicRenderColor = 21
    }
}
