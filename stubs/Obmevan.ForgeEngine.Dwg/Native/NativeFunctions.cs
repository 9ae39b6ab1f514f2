// Stand-in for the native functions under the DWG exporter's managed glue (002_std, Module1): ODA/Teigha
// (release, free, GI simplifier, GS device, OdString), the maker's native export engine, the C++ runtime and
// Win32's MultiByteToWideChar. None can be had here: bodies do nothing or give back a neutral value; memory,
// OdString text and MultiByteToWideChar's count are done in managed code.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Obmevan.ForgeEngine.Dwf.Types.F2d;
using Support = Obmevan.ForgeEngine.Dwg.Support;

internal partial class Module1
{
    internal static unsafe OdRxClass* aua;
    internal static bool cii = true, cri, crk, crq;
    internal static uint __scrt_native_dllmain_reason;
    internal static int __scrt_current_native_startup_state;

    /// <summary>The simplifier draws nothing here; it keeps the vertex cap of the last shell it was given (0: none).</summary>
    internal static uint shellVertexCap;

    // ODA kernel: reference release, heap, OdArray/OdString buffers (address of the 16-byte header)
    internal static unsafe void fbl(OdRxObject* a) { }
    internal static unsafe void odrxFree(void* p) { }
    internal static void cuu(long header) { }
    internal static void dlr(long header) { }
    internal static void ekj(long header) { }
    internal static void ept(long header) { }
    internal static unsafe OdRxObject* dnr(Support.OdDbEntity_Extracter* a, OdRxClass* protocolClass) { return null; }
    internal static unsafe void eev(je* self, long pObject) { *(long*)self = pObject; }

    // OdString: c_str, assignment from OdChar*, sync, destructor
    internal static unsafe ushort* cvc(OdString* s) { return *(ushort**)s; }
    internal static unsafe OdString* ewf(OdString* self, ushort* source) { *(ushort**)self = source; return self; }
    internal static unsafe void fck(OdString* s) { }
    internal static unsafe void fcl(OdString* s) { }

    // std allocator (_Allocate/_Deallocate) and vector tidy-ups
    internal static unsafe void* egu(ulong count, ulong size, bool tryHard) { return (void*)Marshal.AllocHGlobal(checked((IntPtr)(long)(count * size))); }
    internal static unsafe void egv(void* p, ulong count, ulong size) { Marshal.FreeHGlobal((IntPtr)p); }
    internal static unsafe void ewp(std.SizedRecord24F* self) { }
    internal static unsafe void ewq(std.SizedRecord24I* self) { }
    internal static unsafe void ewt(std.SizedRecord24H* self) { }
    internal static unsafe void exe(std.SizedRecord24G* self) { }

    // destructors of native objects
    internal static unsafe void cte(ExportParameters_auto_ptr_* a) { }
    internal static unsafe void dzh(HostAppDwg* a) { }
    internal static unsafe void fmr(OdGeEntity3d* a) { }
    internal static unsafe void dtx(Support.F3dContext* a) { }
    internal static unsafe void dwr(Support.F3dView* a) { }
    internal static unsafe void fqe(OdGsBaseMaterialVectorizer* a) { }
    internal static unsafe void edd(lw* a) { }
    internal static unsafe void ebu(TD_SVF_EXPORT.AlphaComponentDetector* a) { }
    internal static unsafe void eak(TD_SVF_EXPORT.OdDwfDevice* a) { }
    internal static unsafe void enb(TD_2D_EXPORT.Od2dExportView* a) { }
    internal static void fbm(long context) { }

    // GS device and GI geometry simplifier
    internal static unsafe void fnr(OdGsBaseVectorizeDevice* device, OdGsDCRect* rect) { }
    internal static unsafe void fns(OdGsBaseVectorizeDevice* device, OdGsDCRect* rect) { }
    internal static unsafe void foh(OdGiGeometrySimplifier* s, int numVertices, OdGePoint3d* vertexList, int faceListSize, int* faceList, OdGiEdgeData* pEdgeData, OdGiFaceData* pFaceData, OdGiVertexData* pVertexData) { shellVertexCap = 0; }
    internal static unsafe void foi(OdGiGeometrySimplifier* s, int numVertices, OdGePoint3d* vertexList, int faceListSize, int* faceList, OdGiEdgeData* pEdgeData, OdGiFaceData* pFaceData, OdGiVertexData* pVertexData, uint cap) { shellVertexCap = cap; }
    internal static unsafe void ftg(OdGiGeometrySimplifier* s, OdGePoint3d* center, double radius, OdGeVector3d* normal, OdGeVector3d* pExtrusion) { }
    internal static unsafe void ftg(OdGiGeometrySimplifier* s, OdGePoint3d* first, OdGePoint3d* second, OdGePoint3d* third, OdGeVector3d* pExtrusion) { }
    internal static unsafe void ftf(OdGiGeometrySimplifier* s, OdGePoint3d* center, double radius, OdGeVector3d* normal, OdGeVector3d* startVector, double sweepAngle, OdGiArcType arcType, OdGeVector3d* pExtrusion) { }
    internal static unsafe void ftf(OdGiGeometrySimplifier* s, OdGePoint3d* first, OdGePoint3d* second, OdGePoint3d* third, OdGiArcType arcType, OdGeVector3d* pExtrusion) { }
    internal static unsafe void fte(OdGiGeometrySimplifier* s, OdGeEllipArc3d* ellipArc, OdGePoint3d* endPointOverrides, OdGiArcType arcType, OdGeVector3d* pExtrusion) { }
    internal static unsafe bool fte(OdGiGeometrySimplifier* s, OdGeEllipArc3d* ellipArc, double width) { return false; }
    internal static unsafe void fsg(uint* rgbm, OdCmEntityColor.ColorMethod method) { }
    internal static unsafe void ehv(OdGiRasterImage.tagPixelFormatInfo* info) { }
    internal static unsafe void ehw(OdGiRasterImage.tagPixelFormatInfo* info) { }

    // the maker's native export engine
    internal static unsafe void cvp(Obmevan.ForgeEngine.Dwf.Types.Props.IClassFactory classFactory, OdDbEntity* pEntity, IList<Obmevan.ForgeEngine.Dwf.Types.Props.IEntityProp> props) { }
    internal static unsafe ISection enq(TD_SVF_EXPORT.OdDwfDevice* device) { return null; }
    internal static unsafe void enw(TD_SVF_EXPORT.OdDwfDevice* device) { }
    internal static unsafe int ful(TD_2D_EXPORT.Od2dExportDevice* device, int nColorBits, bool bTransparency) { return nColorBits; }
    internal static unsafe ushort* ern(dr* self) { return null; }
    internal static unsafe int ero(dr* self) { return 0; }
    internal static unsafe void eql(dr* self, int length, ushort* buffer) { }

    // mapbox earcut node and compare
    internal static unsafe bool fva(mapbox.detail.d.__l2.rn* pred, mapbox.detail.ri.Node* a, mapbox.detail.ri.Node* b) { return false; }
    internal static unsafe void fvb(mapbox.detail.ri.Node* node, int index, double x, double y) { }

    // C++ runtime start-up and exit
    internal static bool ezp() { return false; }
    internal static bool ezq() { return false; }
    internal static unsafe int _atexit_m(delegate*<void> func) { return 0; }
    internal static void evw() { }

    internal static unsafe int MultiByteToWideChar(uint codePage, uint flags, sbyte* src, int count, char* dst, int dstCount)
    {
        // The system's ANSI code page; a null dst asks only for the count.
        return dst == null ? System.Text.Encoding.Default.GetCharCount((byte*)src, count)
            : System.Text.Encoding.Default.GetChars((byte*)src, count, dst, dstCount);
    }
}
