// Stand-in for the ODA/Teigha native layer (and the C++ runtime pieces) under the DWG exporter's managed glue
// (002_std, Module1): the native library can't be had here. Opaque structs only: the glue handles them by pointer
// and reads or writes the 8-byte slots behind the pointers itself.

// ODA/Teigha kernel, geometry, GI/GS classes, the host app, CRT type_info
    internal struct OdRxObject { } internal struct OdRxClass { } internal struct RxSystemServicesImpl { }
    internal struct OdGePoint3d { } internal struct OdGeVector3d { } internal struct OdGeEllipArc3d { }
    internal struct OdGeEntity3d { } internal struct OdGePlane { } internal struct OdDbEntity { }
    internal struct OdCmTransparency { } internal struct OdGiDrawable { } internal struct OdGiDrawableTraits { }
    internal struct OdGiWorldDraw { } internal struct OdGiEdgeData { } internal struct OdGiFaceData { }
    internal struct OdGiVertexData { } internal struct OdGiGeometrySimplifier { } internal struct OdGsDCRect { }
    internal struct OdGsBaseVectorizeDevice { } internal struct OdGsBaseMaterialViewPC { }
    internal struct OdGsBaseMaterialVectorizer { } internal struct HostAppDwg { } internal struct type_info { }

/// <summary>Here a string is one pointer to its NUL-terminated UTF-16 text.</summary>
[System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Size = 8)]
internal struct OdString { }

/// <summary>The raster image's pixel format description is kept opaque.</summary>
internal struct OdGiRasterImage { internal struct tagPixelFormatInfo { } }

internal struct OdCmEntityColor { internal enum ColorMethod { kByColor } }

internal enum OdGiArcType { kOdGiArcSimple, kOdGiArcSector, kOdGiArcChord }

// native classes the glue names only by short names
    internal struct cv { } internal struct dr { } internal struct je { } internal struct kf { } internal struct lt { }
    internal struct lu { } internal struct lw { } internal struct lx { } internal struct mk { } internal struct ml { }
    internal struct mn { } internal struct mp { } internal struct oj { } internal struct oy { } internal struct pg { }

// gcroot/auto_gcroot and native smart-pointer slots: each holds one 8-byte value (a GCHandle or a pointer)
    internal struct ExportParameters_auto_ptr_ { } internal struct ExportParameters_ptr_ { }
    internal struct F3dGeometryBufferLine_auto_ptr_ { } internal struct F3dGeometryBufferLine_ptr_ { }
    internal struct F3dGeometryBufferMesh_auto_ptr_ { } internal struct F3dGeometryBufferMesh_ptr_ { }
    internal struct F3dGeometryBufferPoint_auto_ptr_ { } internal struct F3dGeometryBufferPoint_ptr_ { }
    internal struct HostAppDwg_new_ptr_ { } internal struct IContext_auto_ptr_ { } internal struct IContext_ptr_ { }
    internal struct LayerInfo_auto_ptr_ { } internal struct LayerInfo_ptr_ { } internal struct Layers_auto_ptr_ { }
    internal struct Layers_ptr_ { } internal struct ObmevanDwgLoader_ptr_ { } internal struct OdString_ptr_ { }
    internal struct Sublayers_auto_ptr_ { } internal struct Sublayers_ptr_ { }
    internal struct OdDbAlignedDimensionBlank_Extracter_ptr_ { }
    internal struct OdDbAlignedDimension_Extracter_ptr_ { } internal struct OdDbArcAlignedText_Extracter_ptr_ { }
    internal struct OdDbArcDimension_Extracter_ptr_ { } internal struct OdDbArc_Extracter_ptr_ { }
    internal struct OdDbBlockReference_Extracter_ptr_ { } internal struct OdDbBody_Extracter_ptr_ { }
    internal struct OdDbCircleBlank_Extracter_ptr_ { } internal struct OdDbCircle_Extracter_ptr_ { }
    internal struct OdDbDiametricDimensionBlank_Extracter_ptr_ { }
    internal struct OdDbDiametricDimension_Extracter_ptr_ { } internal struct OdDbEllipse_Extracter_ptr_ { }
    internal struct OdDbEntity_Extracter_ptr_ { } internal struct OdDbFaceBlank_Extracter_ptr_ { }
    internal struct OdDbFace_Extracter_ptr_ { } internal struct OdDbFcfBlank_Extracter_ptr_ { }
    internal struct OdDbFcf_Extracter_ptr_ { } internal struct OdDbHatch_Extracter_ptr_ { }
    internal struct OdDbLeader_Extracter_ptr_ { } internal struct OdDbLineBlank_Extracter_ptr_ { }
    internal struct OdDbLine_Extracter_ptr_ { } internal struct OdDbMInsertBlockBlank_Extracter_ptr_ { }
    internal struct OdDbMInsertBlock_Extracter_ptr_ { } internal struct OdDbMText_Extracter_ptr_ { }
    internal struct OdDbMlineBlank_Extracter_ptr_ { } internal struct OdDbMline_Extracter_ptr_ { }
    internal struct OdDbOle2Frame_Extracter_ptr_ { } internal struct OdDbOrdinateDimensionBlank_Extracter_ptr_ { }
    internal struct OdDbOrdinateDimension_Extracter_ptr_ { } internal struct OdDbPointBlank_Extracter_ptr_ { }
    internal struct OdDbPointReallyBlank_Extracter_ptr_ { } internal struct OdDbPoint_Extracter_ptr_ { }
    internal struct OdDbPolyFaceMeshBlank_Extracter_ptr_ { } internal struct OdDbPolyFaceMesh_Extracter_ptr_ { }
    internal struct OdDbPolygonMeshBlank_Extracter_ptr_ { } internal struct OdDbPolygonMesh_Extracter_ptr_ { }
    internal struct OdDbPolylineBlank_Extracter_ptr_ { } internal struct OdDbPolyline_Extracter_ptr_ { }
    internal struct OdDbProxyEntity_Extracter_ptr_ { } internal struct OdDbRadialDimensionBlank_Extracter_ptr_ { }
    internal struct OdDbRadialDimension_Extracter_ptr_ { } internal struct OdDbRasterImage_Extracter_ptr_ { }
    internal struct OdDbRayBlank_Extracter_ptr_ { } internal struct OdDbRay_Extracter_ptr_ { }
    internal struct OdDbViewport_Extracter_ptr_ { }

namespace std
{
    internal struct rl { } internal struct na { }
}

namespace msclr
{
    internal struct cd { } internal struct lz { } internal struct ma { } internal struct mc { } internal struct me { }

    namespace interop.details
    {
        internal struct ll { } internal struct pr { }
    }
}

namespace mapbox.detail
{
    namespace ri
    {
        /// <summary>Earcut ring node: 72 bytes of native storage.</summary>
        [System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Size = 72)]
        internal struct Node { private long _ptr; }
    }

    namespace d.__l2
    {
        internal struct rn { }
    }
}
