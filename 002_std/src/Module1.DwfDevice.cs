/*
 * Connects native drawing records to managed objects and to native containers. Several native
 * records keep a GCHandle in their first 8 bytes; matching getter, setter and free helpers turn
 * that slot back into a handle to read, replace or release the managed target. The reset helpers
 * combine the getter and setter to dispose an outgoing IDisposable before storing its replacement.
 * The device methods mostly forward geometry calls to the base simplifier or export device
 * routines, with a vertex-count split for shells and a colour-depth choice for transparency. The
 * rest are container helpers for mapbox.detail node arrays (element addressing, fixed-size
 * allocation and release, min/max and a three-element ordering step), numeric tolerance tests, a
 * multibyte length probe and module-load guards.
 */
using std;
using System.Runtime.InteropServices;

internal partial class Module1 {
    /// <summary>
    /// Replaces the managed object behind an existing GCHandle. The first 8 bytes of root must
    /// already hold an allocated handle: no new handle is made here, and a zero slot makes the
    /// IntPtr-to-GCHandle conversion throw InvalidOperationException. The handle value stays the
    /// same, so the native record keeps the same slot while its target moves to value, and root is
    /// returned for chaining.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe F3dGeometryBufferPoint_ptr_* dvg(F3dGeometryBufferPoint_ptr_* root, Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry.IGeometryBufferPoint value) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Target = (object)value;
        return root;
    }
    /// <summary>
    /// Same slot replacement as dvg, for line buffers. The earlier target is only dropped by the
    /// handle, not disposed.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe F3dGeometryBufferLine_ptr_* dvh(F3dGeometryBufferLine_ptr_* root, Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry.IGeometryBufferLine value) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Target = (object)value;
        return root;
    }
    /// <summary>
    /// Same handle-target swap for mesh buffers; root comes back unchanged.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe F3dGeometryBufferMesh_ptr_* dvi(F3dGeometryBufferMesh_ptr_* root, Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry.IGeometryBufferMesh value) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Target = (object)value;
        return root;
    }
    /// <summary>
    /// Same pattern for the context object. A null value leaves the handle allocated but with no
    /// target.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe IContext_ptr_* dvj(IContext_ptr_* root, Obmevan.ForgeEngine.Dwf.Types.F3d.IContext value) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Target = (object)value;
        return root;
    }
    /// <summary>
    /// Returns null whatever counter and type information are passed, so a lookup by type through
    /// this entry gets nothing.
    /// </summary>
    internal static unsafe void* dvu(std._Ref_count_base* self, type_info* typeInfo) {
        return null;
    }
    /// <summary>
    /// Splits shell output by vertex count. Above 65535 vertices the call goes to foi with 65535
    /// passed as an extra limit; otherwise it goes to foh with the original arguments. For example,
    /// 70000 vertices take the foi path with limit 65535, while exactly 65535 still take foh.
    /// </summary>
    internal static unsafe void dwg(Obmevan.ForgeEngine.Dwg.Support.F3dGeometry* self, int numVertices, OdGePoint3d* vertexList, int faceListSize, int* faceList, OdGiEdgeData* pEdgeData, OdGiFaceData* pFaceData, OdGiVertexData* pVertexData) {
        if (numVertices > 65535) {
            foi((OdGiGeometrySimplifier*)self, numVertices, vertexList, faceListSize, faceList, pEdgeData, pFaceData, pVertexData, 65535u);
        } else {
            foh((OdGiGeometrySimplifier*)self, numVertices, vertexList, faceListSize, faceList, pEdgeData, pFaceData, pVertexData);
        }
    }
    /// <summary>
    /// Ignores the raster image and all its placement, transparency, brightness, contrast and fade
    /// values; this entry draws nothing.
    /// </summary>
    internal static unsafe void dwm(Obmevan.ForgeEngine.Dwg.Support.F3dGeometry* self, OdGePoint3d* origin, OdGeVector3d* u, OdGeVector3d* v, OdGiRasterImage* pImage, [MarshalAs(UnmanagedType.U1)] bool transparency, double brightness, double contrast, double fade) {
    }
    /// <summary>
    /// Empty body, so the geometry object is left as it is.
    /// </summary>
    internal static unsafe void dwn(Obmevan.ForgeEngine.Dwg.Support.F3dGeometry* self) {
    }
    /// <summary>
    /// Releases p through odrxFree; edq, eil, epv and eqj do the same.
    /// </summary>
    internal static unsafe void dxe(void* p) {
        odrxFree(p);
    }
    /// <summary>
    /// The cast reinterprets the pointer, so self must really point at F3dView data when dwr
    /// receives it.
    /// </summary>
    internal static unsafe void dxh(kf* self) {
        dwr((Obmevan.ForgeEngine.Dwg.Support.F3dView*)self);
    }
    internal static unsafe void dyy(OdGsBaseMaterialViewPC* self) {
        fqe((OdGsBaseMaterialVectorizer*)self);
    }
    /// <summary>
    /// Computes how many UTF-16 units a multibyte string of _count bytes needs, plus one for a
    /// terminator. A null output buffer of size 0 makes MultiByteToWideChar report only the
    /// required length. Counts above int.MaxValue are refused before the int cast could wrap, and a
    /// zero result for non-empty input means the conversion failed, so it throws. Example: three
    /// single-byte characters give 3, returned as 4; a count of 0 gives 0 without throwing and
    /// returns 1.
    /// </summary>
    internal static unsafe ulong dzx(sbyte* _str, ulong _count) {
        if (_count > 2147483647ul) {
            throw new System.ArgumentOutOfRangeException("Size of string exceeds INT_MAX.");
        }
        ulong length = (ulong)MultiByteToWideChar(3u, 0u, _str, (int)_count, null, 0);
        if (length == 0ul && _count != 0ul) {
            throw new System.ArgumentException("Conversion from MultiByte to WideChar failed.  Please check the content of the string and/or locale settings.");
        }
        return length + 1ul;
    }
    /// <summary>
    /// Passes the 64-bit value stored at the start of self to fbm; evx does the same for its own
    /// record type.
    /// </summary>
    internal static unsafe void dzy(msclr.interop.details.ll* self) {
        fbm(*(long*)self);
    }
    /// <summary>
    /// The circle, arc and elliptical-arc overloads add no device logic. Self is reinterpreted as
    /// the geometry simplifier base and every argument passes through unchanged.
    /// </summary>
    internal static unsafe void eah(TD_SVF_EXPORT.OdDwfDevice* self, OdGePoint3d* center, double radius, OdGeVector3d* normal, OdGeVector3d* pExtrusion) {
        ftg((OdGiGeometrySimplifier*)self, center, radius, normal, pExtrusion);
    }
    internal static unsafe void eah(TD_SVF_EXPORT.OdDwfDevice* self, OdGePoint3d* firstPoint, OdGePoint3d* secondPoint, OdGePoint3d* thirdPoint, OdGeVector3d* pExtrusion) {
        ftg((OdGiGeometrySimplifier*)self, firstPoint, secondPoint, thirdPoint, pExtrusion);
    }
    internal static unsafe void eai(TD_SVF_EXPORT.OdDwfDevice* self, OdGePoint3d* center, double radius, OdGeVector3d* normal, OdGeVector3d* startVector, double sweepAngle, OdGiArcType arcType, OdGeVector3d* pExtrusion) {
        ftf((OdGiGeometrySimplifier*)self, center, radius, normal, startVector, sweepAngle, arcType, pExtrusion);
    }
    internal static unsafe void eai(TD_SVF_EXPORT.OdDwfDevice* self, OdGePoint3d* firstPoint, OdGePoint3d* secondPoint, OdGePoint3d* thirdPoint, OdGiArcType arcType, OdGeVector3d* pExtrusion) {
        ftf((OdGiGeometrySimplifier*)self, firstPoint, secondPoint, thirdPoint, arcType, pExtrusion);
    }
    internal static unsafe void eaj(TD_SVF_EXPORT.OdDwfDevice* self, OdGeEllipArc3d* ellipArc, OdGePoint3d* endPointOverrides, OdGiArcType arcType, OdGeVector3d* pExtrusion) {
        fte((OdGiGeometrySimplifier*)self, ellipArc, endPointOverrides, arcType, pExtrusion);
    }
    /// <summary>
    /// Passes fte's result back unchanged, so the device accepts or declines a wide elliptical arc
    /// exactly as the base does.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool eaj(TD_SVF_EXPORT.OdDwfDevice* self, OdGeEllipArc3d* ellipArc, double width) {
        return fte((OdGiGeometrySimplifier*)self, ellipArc, width);
    }
    internal static unsafe void eat(OdGeEllipArc3d* self) {
        fmr((OdGeEntity3d*)self);
    }
    /// <summary>
    /// Returns 0 and never reads or changes traits.
    /// </summary>
    internal static unsafe uint eba(TD_SVF_EXPORT.DwfDrawableImpl* self, OdGiDrawableTraits* traits) {
        return 0u;
    }
    /// <summary>
    /// Returns false without drawing anything into worldDraw.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ebb(TD_SVF_EXPORT.DwfDrawableImpl* self, OdGiWorldDraw* worldDraw) {
        return false;
    }
    /// <summary>
    /// ImageDrawable, DwfDrawableImpl, lt, ShellDrawable and ShellDrawableEx all reach edd through
    /// the same lw cast, so each must begin with data laid out as lw expects.
    /// </summary>
    internal static unsafe void ebe(TD_SVF_EXPORT.ImageDrawable* self) {
        edd((lw*)self);
    }
    internal static unsafe void ebg(TD_SVF_EXPORT.DwfDrawableImpl* self) {
        edd((lw*)self);
    }
    internal static unsafe void ebj(lt* self) {
        edd((lw*)self);
    }
    internal static unsafe void ebo(TD_SVF_EXPORT.ShellDrawable* self) {
        edd((lw*)self);
    }
    internal static unsafe void ebr(TD_SVF_EXPORT.ShellDrawableEx* self) {
        edd((lw*)self);
    }
    /// <summary>
    /// Fills formatInfo in two steps, ehw then ehv, and returns the same pointer so the caller can
    /// use the filled struct directly.
    /// </summary>
    internal static unsafe OdGiRasterImage.tagPixelFormatInfo* ebw(TD_SVF_EXPORT.AlphaComponentDetector* self, OdGiRasterImage.tagPixelFormatInfo* formatInfo) {
        ehw(formatInfo);
        ehv(formatInfo);
        return formatInfo;
    }
    /// <summary>
    /// Fixed value 32, independent of the detector's state.
    /// </summary>
    internal static unsafe uint ebx(TD_SVF_EXPORT.AlphaComponentDetector* self) {
        return 32u;
    }
    /// <summary>
    /// Fixed value 4, independent of the detector's state.
    /// </summary>
    internal static unsafe uint eca(TD_SVF_EXPORT.AlphaComponentDetector* self) {
        return 4u;
    }
    /// <summary>
    /// Appends the URL item to the desired rendition of the managed object that enq returns. This
    /// method adds entries; the next three clear them.
    /// </summary>
    internal static unsafe void ecj(TD_SVF_EXPORT.OdDwfDevice* self, Obmevan.ForgeEngine.Dwf.Types.F2d.Misc.IUrlItem wtUrlItem) {
        enq(self).DesiredRendition.Url.Add(wtUrlItem);
    }
    internal static unsafe void eck(TD_SVF_EXPORT.OdDwfDevice* self) {
        enq(self).DesiredRendition.Url.Clear();
    }
    /// <summary>
    /// Clears the URL lookup list, which is separate from the URL list that eck clears.
    /// </summary>
    internal static unsafe void ecl(TD_SVF_EXPORT.OdDwfDevice* self) {
        enq(self).DesiredRendition.UrlLookupList.Clear();
    }
    /// <summary>
    /// Clears the layer list on the same managed object that enq returns.
    /// </summary>
    internal static unsafe void ecm(TD_SVF_EXPORT.OdDwfDevice* self) {
        enq(self).LayerList.Clear();
    }
    /// <summary>
    /// Passes the 8-byte value at the start of pObject to eev together with self, then returns self
    /// so assignments can chain.
    /// </summary>
    internal static unsafe je* edl(je* self, je* pObject) {
        eev(self, *(long*)pObject);
        return self;
    }
    internal static unsafe void edo(OdGiDrawable* self) {
        fbl((OdRxObject*)self);
    }
    internal static unsafe void edq(void* p) {
        odrxFree(p);
    }
    /// <summary>
    /// Hands the pointer stored at the start of self to egv as one element of 48 bytes. The slot
    /// keeps its old value afterwards.
    /// </summary>
    internal static unsafe void edt(SizedRecord16E* self) {
        egv((void*)*(long*)self, 1ul, 48ul);
    }
    /// <summary>
    /// Reads the managed object behind the GCHandle in the first 8 bytes of root and casts it. A
    /// null target gives null, and a target of another type throws InvalidCastException.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe Obmevan.ForgeEngine.Dwf.Types.F2d.Misc.IPolytriangleBuilder edv(mk* root) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        return (Obmevan.ForgeEngine.Dwf.Types.F2d.Misc.IPolytriangleBuilder)handle.Target;
    }
    /// <summary>
    /// Frees the GCHandle in root and zeroes the slot, so the managed object can be collected once
    /// nothing else refers to it. Afterwards the getter and setter for this record fail, because a
    /// zero value cannot be converted back into a handle.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void edw(mk* root) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Free();
        *(long*)root = 0L;
    }
    /// <summary>
    /// Same handle read as edv, for text objects.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables.IText edx(ml* root) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        return (Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables.IText)handle.Target;
    }
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void edy(ml* root) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Free();
        *(long*)root = 0L;
    }
    /// <summary>
    /// Same handle read, for the class factory.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe Obmevan.ForgeEngine.Dwf.Types.F2d.IClassFactory eee(mn* root) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        return (Obmevan.ForgeEngine.Dwf.Types.F2d.IClassFactory)handle.Target;
    }
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void eef(mn* root) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Free();
        *(long*)root = 0L;
    }
    /// <summary>
    /// Same handle read. It returns the stored viewport stack itself, so pushes and pops through
    /// the result change the stack the handle holds.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Collections.Generic.Stack<Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.IViewport> eem(mp* root) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        return (System.Collections.Generic.Stack<Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.IViewport>)handle.Target;
    }
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void een(mp* root) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Free();
        *(long*)root = 0L;
    }
    /// <summary>
    /// Reinterprets lu as AlphaComponentDetector and passes it to ebu.
    /// </summary>
    internal static unsafe void efb(lu* self) {
        ebu((TD_SVF_EXPORT.AlphaComponentDetector*)self);
    }
    /// <summary>
    /// The five methods efc to efg have empty bodies and leave their records unchanged.
    /// </summary>
    internal static unsafe void efc(SizedRecord40B* self) {
    }
    internal static unsafe void efd(SizedRecord24B* self) {
    }
    internal static unsafe void efe(SizedRecord24D* self) {
    }
    internal static unsafe void eff(SizedRecord40A* self) {
    }
    internal static unsafe void efg(SizedRecord24C* self) {
    }
    /// <summary>
    /// Releases _Pnode as one 48-byte element through egv; self is not used.
    /// </summary>
    internal static unsafe void efj(SizedRecord16E* self, SizedRecord48A* _Pnode) {
        egv((void*)_Pnode, 1ul, 48ul);
    }
    /// <summary>
    /// Copies the leading 8-byte value of self into result and returns result. ekc, ekf, ekz, ewh,
    /// exk and eye do the same for other record pairs.
    /// </summary>
    internal static unsafe SizedRecord8E* efl(SizedRecord16A* self, SizedRecord8E* result) {
        *(long*)result = *(long*)self;
        return result;
    }
    /// <summary>
    /// Releases the stored pointer as one 16-byte element, then zeroes the slot so the record no
    /// longer refers to the released block. efu does the same for its record type.
    /// </summary>
    internal static unsafe void efq(SizedRecord40D* self) {
        egv((void*)*(long*)self, 1ul, 16ul);
        *(long*)self = 0L;
    }
    internal static unsafe void efu(SizedRecord40C* self) {
        egv((void*)*(long*)self, 1ul, 16ul);
        *(long*)self = 0L;
    }
    /// <summary>
    /// egq, egw and egx have empty bodies, so calling them has no effect.
    /// </summary>
    internal static unsafe void egq(std.na* self, SizedRecord48A** _Ptr) {
    }
    internal static unsafe void egw(std._Container_base12* self) {
    }
    internal static unsafe void egx(std._Iterator_base12* self) {
    }
    internal static unsafe void eil(void* p) {
        odrxFree(p);
    }
    /// <summary>
    /// Calls fsg with kByColor first, then packs red, green and blue into the low three bytes while
    /// keeping the top byte of *pRGBM. The mask -16776961 keeps the top and bottom bytes of the old
    /// value, the shifted red and green fill the middle two bytes, and &amp; -256 clears the low
    /// byte before blue is ORed in. Example: red 0x12, green 0x34 and blue 0x56 make the low 24
    /// bits 0x123456, and the top byte stays as fsg left it.
    /// </summary>
    internal static unsafe void eir(uint* pRGBM, byte red, byte green, byte blue) {
        fsg(pRGBM, OdCmEntityColor.ColorMethod.kByColor);
        *(int*)pRGBM = ((red << 8 | green) << 8 | *(int*)pRGBM & -16776961) & -256 | blue;
    }
    /// <summary>
    /// True when x lies within [-tol, tol], bounds included. Because the test uses two negated
    /// comparisons, a NaN x counts as zero. Example: with tol 1e-10, x = -1e-10 is zero and x =
    /// 2e-10 is not.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool OdZero(double x, double tol) {
        return !(x > tol) && !(x < -tol);
    }
    /// <summary>
    /// Passes the stored pointer moved back 16 bytes to ekj, so ekj receives an address 16 bytes
    /// before the one self holds. epn does the same with ept.
    /// </summary>
    internal static unsafe void ejz(oj* self) {
        ekj(*(long*)self - 16L);
    }
    internal static unsafe SizedRecord8F* ekc(SizedRecord16B* self, SizedRecord8F* result) {
        *(long*)result = *(long*)self;
        return result;
    }
    internal static unsafe SizedRecord8C* ekf(SizedRecord16C* self, SizedRecord8C* result) {
        *(long*)result = *(long*)self;
        return result;
    }
    /// <summary>
    /// ekh, ekp and ekt release the stored pointer as one element of 32, 56 and 40 bytes
    /// respectively, without clearing the slot.
    /// </summary>
    internal static unsafe void ekh(SizedRecord16H* self) {
        egv((void*)*(long*)self, 1ul, 32ul);
    }
    internal static unsafe void ekp(SizedRecord16F* self) {
        egv((void*)*(long*)self, 1ul, 56ul);
    }
    /// <summary>
    /// Same handle read for the colour list; the List is returned by reference, not copied.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe System.Collections.Generic.List<Obmevan.ForgeEngine.Dwf.Types.F2d.Misc.IRGBA32> ekr(oy* root) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        return (System.Collections.Generic.List<Obmevan.ForgeEngine.Dwf.Types.F2d.Misc.IRGBA32>)handle.Target;
    }
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void eks(oy* root) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Free();
        *(long*)root = 0L;
    }
    internal static unsafe void ekt(SizedRecord16G* self) {
        egv((void*)*(long*)self, 1ul, 40ul);
    }
    /// <summary>
    /// Same handle read for the section object; elg uses it both to compare and to dispose.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe Obmevan.ForgeEngine.Dwf.Types.F2d.ISection ekv(cv* root) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        return (Obmevan.ForgeEngine.Dwf.Types.F2d.ISection)handle.Target;
    }
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void ekw(cv* root) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Free();
        *(long*)root = 0L;
    }
    internal static unsafe SizedRecord8D* ekz(SizedRecord16D* self, SizedRecord8D* result) {
        *(long*)result = *(long*)self;
        return result;
    }
    internal static unsafe SizedRecord8G* ekf(SizedRecord16C* self, SizedRecord8G* result) {
        *(long*)result = *(long*)self;
        return result;
    }
    /// <summary>
    /// Swaps the section held by the handle in self. If _new_ptr is the same reference already
    /// stored, nothing happens, which keeps the current object from being disposed while it is
    /// still in use. Otherwise the old object, if present and IDisposable, is disposed before ell
    /// stores the new one. Passing null disposes the old object and leaves the handle with no
    /// target.
    /// </summary>
    internal static unsafe void elg(msclr.cd* self, Obmevan.ForgeEngine.Dwf.Types.F2d.ISection _new_ptr) {
        if ((object)ekv((cv*)self) != (object)_new_ptr) {
            if ((object)ekv((cv*)self) != null) {
                System.IDisposable disposable = (object)ekv((cv*)self) as System.IDisposable;
                if (disposable != null) {
                    disposable.Dispose();
                }
            }
            ell((cv*)self, _new_ptr);
        }
    }
    /// <summary>
    /// Same dispose-then-replace rule for the class factory, storing through elm.
    /// </summary>
    internal static unsafe void elh(msclr.mc* self, Obmevan.ForgeEngine.Dwf.Types.F2d.IClassFactory _new_ptr) {
        if ((object)eee((mn*)self) != (object)_new_ptr) {
            if ((object)eee((mn*)self) != null) {
                System.IDisposable disposable = (object)eee((mn*)self) as System.IDisposable;
                if (disposable != null) {
                    disposable.Dispose();
                }
            }
            elm((mn*)self, _new_ptr);
        }
    }
    /// <summary>
    /// Stores value as the target of the existing handle in root, as dvg does; elg calls it after
    /// disposing the old section.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe cv* ell(cv* root, Obmevan.ForgeEngine.Dwf.Types.F2d.ISection value) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Target = (object)value;
        return root;
    }
    /// <summary>
    /// Target store for the class factory, used by elh.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe mn* elm(mn* root, Obmevan.ForgeEngine.Dwf.Types.F2d.IClassFactory value) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Target = (object)value;
        return root;
    }
    /// <summary>
    /// Complement of OdZero for ordinary numbers: true when the absolute value of x exceeds tol. A
    /// NaN x gives false here, while OdZero gives true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool OdNonZero(double x, double tol) {
        return x > tol || x < -tol;
    }
    /// <summary>
    /// Forwards to enb with self reinterpreted as the 2D export view; eqr does the same for lx.
    /// </summary>
    internal static unsafe void ena(TD_SVF_EXPORT.OdDwfView* self) {
        enb((TD_2D_EXPORT.Od2dExportView*)self);
    }
    /// <summary>
    /// Passes the output rectangle unchanged to fns on the base vectorize device.
    /// </summary>
    internal static unsafe void ent(TD_SVF_EXPORT.OdDwfDevice* self, OdGsDCRect* outputRect) {
        fns((OdGsBaseVectorizeDevice*)self, outputRect);
    }
    /// <summary>
    /// With transparency requested the colour depth is fixed at 32 and nColorBits is ignored.
    /// Otherwise ful on the 2D export device decides, called with its own transparency flag false.
    /// Example: nColorBits 8 with transparency gives 32; without transparency the result is
    /// whatever ful returns for 8.
    /// </summary>
    internal static unsafe int enu(TD_SVF_EXPORT.OdDwfDevice* self, int nColorBits, [MarshalAs(UnmanagedType.U1)] bool bTransparency) {
        int colorBits;
        if (bTransparency) {
            colorBits = 32;
        } else {
            colorBits = ful((TD_2D_EXPORT.Od2dExportDevice*)self, nColorBits, false);
        }
        return colorBits;
    }
    /// <summary>
    /// Runs enw only while the static flag cii is set, then clears the flag, so repeated calls do
    /// nothing until cii is set again. Because the flag is static, it is shared by every device,
    /// not kept per self.
    /// </summary>
    internal static unsafe void env(TD_SVF_EXPORT.OdDwfDevice* self) {
        if (cii) {
            enw(self);
            cii = false;
        }
    }
    /// <summary>
    /// Passes the font to fcl as an OdString, so the font's leading data is treated as a string
    /// object.
    /// </summary>
    internal static unsafe void eor(TD_2D_EXPORT.Od2dFont* self) {
        fcl((OdString*)self);
    }
    internal static unsafe void epn(dr* self) {
        ept(*(long*)self - 16L);
    }
    /// <summary>
    /// Gets the buffer from ern first, then passes ero's value and that buffer to eql.
    /// </summary>
    internal static unsafe void epo(dr* self) {
        ushort* buffer = ern(self);
        eql(self, ero(self), buffer);
    }
    internal static unsafe void epv(void* p) {
        odrxFree(p);
    }
    internal static unsafe void eqj(void* p) {
        odrxFree(p);
    }
    /// <summary>
    /// Reinterprets pg as the DWF device and hands it to eak.
    /// </summary>
    internal static unsafe void eqo(pg* self) {
        eak((TD_SVF_EXPORT.OdDwfDevice*)self);
    }
    internal static unsafe void eqr(lx* self) {
        enb((TD_2D_EXPORT.Od2dExportView*)self);
    }
    /// <summary>
    /// Empty body; the drawable array and its count are ignored.
    /// </summary>
    internal static unsafe void era(OdGiDrawable** objects, uint numObjects) {
    }
    /// <summary>
    /// Dispose-then-replace for the polytriangle builder, following the same rules as elg and
    /// storing through eru.
    /// </summary>
    internal static unsafe void erj(msclr.lz* self, Obmevan.ForgeEngine.Dwf.Types.F2d.Misc.IPolytriangleBuilder _new_ptr) {
        if ((object)edv((mk*)self) != (object)_new_ptr) {
            if ((object)edv((mk*)self) != null) {
                System.IDisposable disposable = (object)edv((mk*)self) as System.IDisposable;
                if (disposable != null) {
                    disposable.Dispose();
                }
            }
            eru((mk*)self, _new_ptr);
        }
    }
    /// <summary>
    /// Same rule for the text object, storing through erv.
    /// </summary>
    internal static unsafe void erk(msclr.ma* self, Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables.IText _new_ptr) {
        if ((object)edx((ml*)self) != (object)_new_ptr) {
            if ((object)edx((ml*)self) != null) {
                System.IDisposable disposable = (object)edx((ml*)self) as System.IDisposable;
                if (disposable != null) {
                    disposable.Dispose();
                }
            }
            erv((ml*)self, _new_ptr);
        }
    }
    /// <summary>
    /// Same rule for the viewport stack. A plain Stack is not IDisposable, so the disposal check
    /// finds nothing and the old stack is simply dropped.
    /// </summary>
    internal static unsafe void erl(msclr.me* self, System.Collections.Generic.Stack<Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.IViewport> _new_ptr) {
        if ((object)eem((mp*)self) != (object)_new_ptr) {
            if (eem((mp*)self) != null) {
                System.IDisposable disposable = (object)eem((mp*)self) as System.IDisposable;
                if (disposable != null) {
                    disposable.Dispose();
                }
            }
            ery((mp*)self, _new_ptr);
        }
    }
    /// <summary>
    /// Handle target store for the polytriangle builder, used by erj; erv and ery below do the same
    /// for text and the viewport stack.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe mk* eru(mk* root, Obmevan.ForgeEngine.Dwf.Types.F2d.Misc.IPolytriangleBuilder value) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Target = (object)value;
        return root;
    }
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe ml* erv(ml* root, Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables.IText value) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Target = (object)value;
        return root;
    }
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe mp* ery(mp* root, System.Collections.Generic.Stack<Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.IViewport> value) {
        nint handlePtr = new System.IntPtr(*(long*)root);
        System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handlePtr;
        handle.Target = (object)value;
        return root;
    }
    /// <summary>
    /// Stores the address of value in the first 8 bytes of self, not a copy of the string, so the
    /// OdString must stay valid while the record refers to it.
    /// </summary>
    internal static unsafe SizedRecord8P* esk(SizedRecord8P* self, OdString* value) {
        *(long*)self = (long)value;
        return self;
    }
    /// <summary>
    /// Registers evw with _atexit_m so that it runs during module shutdown.
    /// </summary>
    internal static unsafe void evv() {
        _atexit_m((delegate*<void>)(&evw));
    }
    internal static unsafe void evx(msclr.interop.details.pr* self) {
        fbm(*(long*)self);
    }
    /// <summary>
    /// Reinterprets the char pointer as 16-bit units and calls the ushort overload. Both types are
    /// 2 bytes wide, so no character conversion takes place.
    /// </summary>
    internal static unsafe OdString* ewf(OdString* self, char* source) {
        return ewf(self, (ushort*)source);
    }
    internal static unsafe SizedRecord8N* ewh(SizedRecord24F* self, SizedRecord8N* result) {
        *(long*)result = *(long*)self;
        return result;
    }
    /// <summary>
    /// ewi, ewl, ewn and exb each hand their record to one other routine (ewp, ewq, ewt and exe)
    /// and do nothing else.
    /// </summary>
    internal static unsafe void ewi(SizedRecord24F* self) {
        ewp(self);
    }
    internal static unsafe void ewl(SizedRecord24I* self) {
        ewq(self);
    }
    internal static unsafe void ewn(SizedRecord24H* self) {
        ewt(self);
    }
    internal static unsafe void exb(SizedRecord24G* self) {
        exe(self);
    }
    /// <summary>
    /// Returns self unchanged, as exm, eym, eyq, eyr and eyu do for their arguments.
    /// </summary>
    internal static unsafe std.rl* exd(std.rl* self) {
        return self;
    }
    /// <summary>
    /// Compares only the leading 8-byte values, so two records are unequal exactly when they hold
    /// different addresses.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool exf(SizedRecord8L* self, SizedRecord8L* _Right) {
        return *(long*)self != *(long*)_Right;
    }
    /// <summary>
    /// Advances the stored pointer by 8 bytes, one Node* slot, and returns self as a prefix
    /// increment would. Example: 0x1000 becomes 0x1008.
    /// </summary>
    internal static unsafe SizedRecord8O* exg(SizedRecord8O* self) {
        *(long*)self = *(long*)self + 8;
        return self;
    }
    /// <summary>
    /// Returns the Node** held in self, which is the current slot address, not the Node it points
    /// to.
    /// </summary>
    internal static unsafe mapbox.detail.ri.Node** exh(SizedRecord8O* self) {
        return *(mapbox.detail.ri.Node***)self;
    }
    internal static unsafe SizedRecord8O* exk(SizedRecord24G* self, SizedRecord8O* result) {
        *(long*)result = *(long*)self;
        return result;
    }
    /// <summary>
    /// Releases _Count nodes of 72 bytes each through egv. _Count must match the count given to eyo
    /// for the same block so the sizes agree.
    /// </summary>
    internal static unsafe void exl(std.rl* self, mapbox.detail.ri.Node* _Ptr, ulong _Count) {
        egv((void*)_Ptr, _Count, 72ul);
    }
    internal static unsafe SizedRecord24F* exm(SizedRecord24F* _Arg) {
        return _Arg;
    }
    /// <summary>
    /// Returns the pointer to the larger value using an unsigned 64-bit comparison, and _Left on a
    /// tie. Example: 5 and 5 return _Left; 3 and 9 return _Right.
    /// </summary>
    internal static unsafe ulong* exn(ulong* _Left, ulong* _Right) {
        return ((ulong)(*(long*)_Left) < (ulong)(*(long*)_Right)) ? _Right : _Left;
    }
    /// <summary>
    /// Addresses element _Pos of an array of 24-byte elements whose base pointer sits at the start
    /// of self: base + _Pos * 24. For example, _Pos 3 lands 72 bytes in; _Pos must be below the
    /// element count.
    /// </summary>
    internal static unsafe SizedRecord24H* exq(SizedRecord24I* self, ulong _Pos) {
        return (SizedRecord24H*)((long)(_Pos * 24ul) + *(long*)self);
    }
    /// <summary>
    /// Pointer to the smaller value. Equal values, and any comparison involving NaN, return _Left.
    /// </summary>
    internal static unsafe double* ext(double* _Left, double* _Right) {
        return (*_Right < *_Left) ? _Right : _Left;
    }
    /// <summary>
    /// Pointer to the larger value, with the same tie and NaN rule as ext.
    /// </summary>
    internal static unsafe double* exu(double* _Left, double* _Right) {
        return (*_Left < *_Right) ? _Right : _Left;
    }
    /// <summary>
    /// Slot _Pos of an array of Node pointers, at base + _Pos * 8.
    /// </summary>
    internal static unsafe mapbox.detail.ri.Node** exw(SizedRecord24G* self, ulong _Pos) {
        return (mapbox.detail.ri.Node**)((long)(_Pos * 8ul) + *(long*)self);
    }
    /// <summary>
    /// Element _Pos of an array of 16-byte records, at base + _Pos * 16, so _Pos 2 is 32 bytes in.
    /// </summary>
    internal static unsafe SizedRecord16S* exz(SizedRecord24H* self, ulong _Pos) {
        return (SizedRecord16S*)((long)(_Pos * 16ul) + *(long*)self);
    }
    internal static unsafe SizedRecord8M* eye(SizedRecord24H* self, SizedRecord8M* result) {
        *(long*)result = *(long*)self;
        return result;
    }
    /// <summary>
    /// Views the start of the record as a double pointer without copying anything.
    /// </summary>
    internal static unsafe double* eyk(SizedRecord16S* _Arr) {
        return (double*)_Arr;
    }
    internal static unsafe int* eym(int* _Arg) {
        return _Arg;
    }
    /// <summary>
    /// Allocates room for _Count nodes of 72 bytes each through egu; release the block with exl
    /// using the same count.
    /// </summary>
    internal static unsafe mapbox.detail.ri.Node* eyo(std.rl* self, ulong _Count) {
        return (mapbox.detail.ri.Node*)egu(_Count, 72ul, true);
    }
    internal static unsafe int* eyq(int* _Arg) {
        return _Arg;
    }
    internal static unsafe double* eyr(double* _Arg) {
        return _Arg;
    }
    /// <summary>
    /// Builds a node in place through fvb, using the index and coordinates read from the pointers.
    /// If fvb throws, constructed stays false and the finally block hands the memory to delete
    /// before the exception continues. A null _Ptr skips construction and frees nothing.
    /// </summary>
    internal static unsafe void eys(std.rl* self, mapbox.detail.ri.Node* _Ptr, int* index, double* x, double* y) {
        mapbox.detail.ri.Node* node = _Ptr;
        bool constructed = false;
        try {
            if (_Ptr != null) {
                fvb(_Ptr, *index, *x, *y);
            }
            constructed = true;
        } finally {
            if (!constructed) {
                delete((void*)node, (void*)_Ptr);
            }
        }
    }
    internal static unsafe double* eyu(double* _Arg) {
        return _Arg;
    }
    /// <summary>
    /// Identical to eys, including the cleanup when fvb throws.
    /// </summary>
    internal static unsafe void eyv(std.rl* self, mapbox.detail.ri.Node* _Ptr, int* index, double* x, double* y) {
        mapbox.detail.ri.Node* node = _Ptr;
        bool constructed = false;
        try {
            if (_Ptr != null) {
                fvb(_Ptr, *index, *x, *y);
            }
            constructed = true;
        } finally {
            if (!constructed) {
                delete((void*)node, (void*)_Ptr);
            }
        }
    }
    /// <summary>
    /// Orders the nodes at _First, _Mid and _Last using the predicate fva, where true means its
    /// first node belongs before its second. It swaps mid and first if needed, then last and mid,
    /// and after that second swap checks the moved node against first once more. Example with a
    /// less-than predicate and values 3, 1, 2: the first step gives 1, 3, 2; the second gives 1, 2,
    /// 3; the final check of 2 against 1 swaps nothing.
    /// </summary>
    internal static unsafe void eze(mapbox.detail.ri.Node** _First, mapbox.detail.ri.Node** _Mid, mapbox.detail.ri.Node** _Last, mapbox.detail.d.__l2.rn* _Pred) {
        if (fva(_Pred, *_Mid, *_First)) {
            mapbox.detail.ri.Node* coord_2 = *_Mid;
            *_Mid = *_First;
            *_First = coord_2;
        }
        if (fva(_Pred, *_Last, *_Mid)) {
            mapbox.detail.ri.Node* coord_1 = *_Last;
            *_Last = *_Mid;
            *_Mid = coord_1;
            if (fva(_Pred, coord_1, *_First)) {
                mapbox.detail.ri.Node* coord_0 = *_Mid;
                *_Mid = *_First;
                *_First = coord_0;
            }
        }
    }
    internal static double abs(double _Xx) {
        return System.Math.Abs(_Xx);
    }
    /// <summary>
    /// Positive infinity; every finite value compares below it.
    /// </summary>
    internal static double ezg() {
        return double.PositiveInfinity;
    }
    /// <summary>
    /// Never returns: it wraps both the first load failure and the later nested one in a single
    /// exception.
    /// </summary>
    internal static void ezi(System.Exception innerException, System.Exception nestedException) {
        throw new c.ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
    }
    /// <summary>
    /// Throws a module load exception with the message; the overload below also keeps
    /// innerException as the cause.
    /// </summary>
    internal static void ezj(string errorMessage) {
        throw new c.ModuleLoadException(errorMessage);
    }
    internal static void ezj(string errorMessage, System.Exception innerException) {
        throw new c.ModuleLoadException(errorMessage, innerException);
    }
    /// <summary>
    /// Adds handler to the handler list of the module uninitializer.
    /// </summary>
    internal static void ezk(System.EventHandler handler) {
        c.ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
    }
    /// <summary>
    /// True only when the recorded native DLL entry reason is greater than 1.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool __scrt_is_safe_for_managed_code() {
        return __scrt_native_dllmain_reason > 1u;
    }
    /// <summary>
    /// Keeps a boxed int.MaxValue alive and returns 0; cookie is never read.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe int ezo(void* cookie) {
        System.GC.KeepAlive(int.MaxValue);
        return 0;
    }
    /// <summary>
    /// Operator precedence groups this as (ezp() &amp;&amp; !crk) || (ezq() &amp;&amp; !crq
    /// &amp;&amp; startup state == 0), so either group alone makes the result true.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool ezr() {
        return ezp() && !crk || ezq() && !crq && __scrt_current_native_startup_state == 0;
    }
    /// <summary>
    /// Returns the static flag cri as it stands.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool ezs() {
        return cri;
    }
}
