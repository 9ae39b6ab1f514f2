// Stand-in for the maker's native DWG export engine (TD_SVF_EXPORT, TD_2D_EXPORT and the native half of
// Obmevan.ForgeEngine.Dwg.Support) and for the C++/CLI module start-up classes: none can be had here.
// Opaque structs the glue (002_std, Module1) handles by pointer; the module exceptions are plain exceptions.
using System;

namespace Obmevan.ForgeEngine.Dwg.Support
{
    /// <summary>The export parameters the engine keeps in a GCHandle slot.</summary>
    internal class ExportParameters { }

    internal struct ExportEngineImpl { } internal struct F3dContext { } internal struct F3dDevice { }
    internal struct F3dGeometry { } internal struct F3dView { }

    internal struct OdDb2LineAngularDimension_Extracter { } internal struct OdDb2dPolyline_Extracter { }
    internal struct OdDb3PointAngularDimension_Extracter { } internal struct OdDb3dPolyline_Extracter { }
    internal struct OdDb3dSolid_Extracter { } internal struct OdDbAlignedDimension_Extracter { }
    internal struct OdDbArcAlignedText_Extracter { } internal struct OdDbArcDimension_Extracter { }
    internal struct OdDbArc_Extracter { } internal struct OdDbBlockReference_Extracter { }
    internal struct OdDbBody_Extracter { } internal struct OdDbCircle_Extracter { }
    internal struct OdDbDiametricDimension_Extracter { } internal struct OdDbEllipse_Extracter { }
    internal struct OdDbEntity_Extracter { } internal struct OdDbFace_Extracter { }
    internal struct OdDbFcf_Extracter { } internal struct OdDbHatch_Extracter { }
    internal struct OdDbLeader_Extracter { } internal struct OdDbLine_Extracter { }
    internal struct OdDbMInsertBlock_Extracter { } internal struct OdDbMText_Extracter { }
    internal struct OdDbMline_Extracter { } internal struct OdDbOle2Frame_Extracter { }
    internal struct OdDbOrdinateDimension_Extracter { } internal struct OdDbPoint_Extracter { }
    internal struct OdDbPolyFaceMesh_Extracter { } internal struct OdDbPolygonMesh_Extracter { }
    internal struct OdDbPolyline_Extracter { } internal struct OdDbProxyEntity_Extracter { }
    internal struct OdDbRadialDimension_Extracter { } internal struct OdDbRasterImage_Extracter { }
    internal struct OdDbRay_Extracter { } internal struct OdDbRegion_Extracter { }
    internal struct OdDbRotatedDimension_Extracter { } internal struct OdDbShape_Extracter { }
    internal struct OdDbSolid_Extracter { } internal struct OdDbSpline_Extracter { }
    internal struct OdDbTable_Extracter { } internal struct OdDbText_Extracter { }
    internal struct OdDbTrace_Extracter { } internal struct OdDbViewport_Extracter { }
    internal struct OdDbWipeout_Extracter { } internal struct OdDbXline_Extracter { }
}

namespace TD_SVF_EXPORT
{
    internal struct OdDwfDevice { } internal struct OdDwfView { } internal struct DwfDrawableImpl { }
    internal struct ImageDrawable { } internal struct ShellDrawable { } internal struct ShellDrawableEx { }
    internal struct AlphaComponentDetector { }
}

namespace TD_2D_EXPORT
{
    internal struct Od2dExportDevice { } internal struct Od2dExportView { } internal struct Od2dFont { }
}

namespace c
{
    internal class ModuleLoadException : Exception
    {
        public ModuleLoadException(string message) : base(message) { }
        public ModuleLoadException(string message, Exception innerException) : base(message, innerException) { }
    }

    internal class ModuleLoadExceptionHandlerException : ModuleLoadException
    {
        public ModuleLoadExceptionHandlerException(string message, Exception innerException, Exception nestedException)
            : base(message, innerException) { }
    }

    /// <summary>Runs the handlers it is given when the domain unloads.</summary>
    internal class ModuleUninitializer
    {
        internal static readonly ModuleUninitializer _ModuleUninitializer = new ModuleUninitializer();

        internal void AddHandler(EventHandler handler) { AppDomain.CurrentDomain.DomainUnload += handler; }
    }
}
