/*
 * Connects native pointer slots to managed objects for the DWG export and geometry code. Export
 * parameters, layer info, layer maps, sublayer lists, geometry buffers and a context each sit
 * behind a 64-bit slot holding a GCHandle value. For each type one method reads the target, one
 * frees the handle and zeroes the slot, and one resets it, disposing the old target before storing
 * the new one; some types also have a method that swaps the target in place. A slot must hold an
 * allocated handle before any of these run, and freeing must come last. Most other methods recast
 * a typed pointer and forward it to one shared routine.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Support = Obmevan.ForgeEngine.Dwg.Support;

internal partial class Module1
{
    /// <summary>
    /// Recasts the services pointer to OdRxObject* so it takes the same fbl path as the extracter
    /// pointers further down.
    /// </summary>
    internal unsafe static void csw(RxSystemServicesImpl* a)
    {
        fbl((OdRxObject*)a);
    }

    /// <summary>
    /// The engine pointer is recast to an ExportParameters auto_ptr slot at the same address, so
    /// cte reads and writes the first 8 bytes of the engine object as that slot.
    /// </summary>
    internal unsafe static void cta(Support.ExportEngineImpl* a)
    {
        cte((ExportParameters_auto_ptr_*)a);
    }

    /// <summary>
    /// ctc and ctd have empty bodies; they return at once without reading or writing the loader
    /// slot.
    /// </summary>
    internal unsafe static void ctc(ObmevanDwgLoader_ptr_* a)
    {
    }
    internal unsafe static void ctd(ObmevanDwgLoader_ptr_* a)
    {
    }

    /// <summary>
    /// Reads the 8 bytes at a as a GCHandle value and returns its target cast to ExportParameters.
    /// A zero slot makes the IntPtr-to-GCHandle conversion throw InvalidOperationException. A
    /// target of another type throws InvalidCastException. A null target comes back as null, which
    /// ctx relies on to skip disposal.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal unsafe static Support.ExportParameters ctf(ExportParameters_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        return (Support.ExportParameters)handle.Target;
    }
    /// <summary>
    /// Frees the handle first and then writes zero into the slot. After that, a read through ctf or
    /// a second ctg on the same slot throws at the GCHandle conversion instead of touching the
    /// freed handle. Nothing is disposed here: the target is only released from the handle.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal unsafe static void ctg(ExportParameters_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        handle.Free();
        *(long*)a = 0;
    }

    /// <summary>
    /// Recasts the new_ptr slot to HostAppDwg* at the same address and hands it to dzh.
    /// </summary>
    internal unsafe static void ctn(HostAppDwg_new_ptr_* a)
    {
        dzh((HostAppDwg*)a);
    }

    /// <summary>
    /// cts and ctt have empty bodies; the HostAppDwg slot is left unchanged.
    /// </summary>
    internal unsafe static void cts(HostAppDwg_new_ptr_* a)
    {
    }
    internal unsafe static void ctt(HostAppDwg_new_ptr_* a)
    {
    }

    /// <summary>
    /// Replaces the ExportParameters held by the slot, disposing the old one. For example, if the
    /// slot holds disposable A and B is passed, A.Dispose() runs and the handle then points at B.
    /// Calling again with B does nothing.
    /// </summary>
    internal unsafe static void ctx(ExportParameters_auto_ptr_* a, Support.ExportParameters _new_ptr)
    {
        // Both sides are cast to object, so this is a plain reference check. Passing the object
        // already held is a no-op, which keeps a reused object from being disposed and then stored
        // again.
        if ((object)ctf((ExportParameters_ptr_*)a) != (object)_new_ptr)
        {
            // ctf is called again for each check, so each test re-reads the slot and its handle.
            if (ctf((ExportParameters_ptr_*)a) != null)
            {
                // Targets that do not implement IDisposable are replaced without any cleanup call.
                IDisposable disposable = ctf((ExportParameters_ptr_*)a) as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
            // The new value goes into the existing handle through cud, so no handle is allocated.
            // Passing null leaves the handle alive with a null target, and later ctf calls return
            // null.
            cud((ExportParameters_ptr_*)a, _new_ptr);
        }
    }
    /// <summary>
    /// Sets the target of the handle already in the slot. It never allocates, so the slot must hold
    /// a live handle, and the slot's own value stays the same. It returns a so the call can be used
    /// inside an expression.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal unsafe static ExportParameters_ptr_* cud(ExportParameters_ptr_* a, Support.ExportParameters t)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        handle.Target = t;
        return a;
    }
    /// <summary>
    /// Both arguments are ignored; the body is empty.
    /// </summary>
    internal unsafe static void delete(void* A_0, void* A_1)
    {
    }
    /// <summary>
    /// Reads the slot's 64-bit value and passes it, lowered by 16, to cuu. A slot holding 0x1010
    /// passes 0x1000. The slot itself is not written.
    /// </summary>
    internal unsafe static void cuv(OdString_ptr_* a)
    {
        cuu((*(long*)a) - 16L);
    }

    /// <summary>
    /// Turns the character pointer returned by cvc for the given string into a managed string.
    /// </summary>
    internal unsafe static string cvd(OdString* from)
    {
        char* ptr = (char*)cvc(from);
        string result;
        // A null pointer maps to a null result, not to an empty string, so callers must check for
        // null.
        if (ptr == null)
        {
            result = null;
        }
        else
        {
            // new string(char*) copies UTF-16 characters up to the first zero character. The
            // result is therefore independent of the native buffer once this returns.
            result = new string(ptr);
        }
        return result;
    }

    /// <summary>
    /// Calls fck on a and returns the same pointer, so the call can be chained inside an
    /// expression.
    /// </summary>
    internal unsafe static OdString* cvm(OdString* a)
    {
        fck(a);
        return a;
    }

    /// <summary>
    /// The plane pointer is recast to OdGeEntity3d* at the same address and passed to fmr.
    /// </summary>
    internal unsafe static void cvq(OdGePlane* a)
    {
        fmr((OdGeEntity3d*)a);
    }

    /// <summary>
    /// Returns the static field aua. cvy below returns the same field.
    /// </summary>
    internal unsafe static OdRxClass* cvx()
    {
        return aua;
    }
    /// <summary>
    /// The instance argument is ignored, so every entity extracter instance reports the same class
    /// as cvx.
    /// </summary>
    internal unsafe static OdRxClass* cvy(Support.OdDbEntity_Extracter* a)
    {
        return aua;
    }
    /// <summary>
    /// Forwards the extracter pointer and the protocol class to dnr unchanged and returns its
    /// result.
    /// </summary>
    internal unsafe static OdRxObject* cvz(Support.OdDbEntity_Extracter* a, OdRxClass* protocolClass)
    {
        return dnr(a, protocolClass);
    }
    /// <summary>
    /// The extracter pointer a is not passed on; the call depends only on the factory, the entity
    /// pointer and the props list given to cvp.
    /// </summary>
    internal unsafe static void cwe(Support.OdDbEntity_Extracter* a, Obmevan.ForgeEngine.Dwf.Types.Props.IClassFactory classFactory, OdDbEntity* pEntity, IList<Obmevan.ForgeEngine.Dwf.Types.Props.IEntityProp> props)
    {
        cvp(classFactory, pEntity, props);
    }

    /// <summary>
    /// Each method from here through dex recasts its own pointer type to OdRxObject* at the same
    /// address and calls fbl. Any change to fbl therefore affects every one of these extracter and
    /// services pointers at once.
    /// </summary>
    internal unsafe static void cye(OdDbAlignedDimensionBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyf(OdDbAlignedDimension_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyg(OdDbArcAlignedText_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyh(OdDbArcDimension_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyi(OdDbArc_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyj(OdDbBlockReference_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyk(OdDbBody_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyl(OdDbCircleBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cym(OdDbCircle_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyn(OdDbDiametricDimensionBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyo(OdDbDiametricDimension_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyp(OdDbEllipse_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyq(OdDbEntity_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyr(OdDbFaceBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cys(OdDbFace_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyt(OdDbFcfBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyu(OdDbFcf_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyv(OdDbHatch_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyw(OdDbLeader_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyx(OdDbLineBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyy(OdDbLine_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cyz(OdDbMInsertBlockBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cza(OdDbMInsertBlock_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czb(OdDbMText_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czc(OdDbMlineBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czd(OdDbMline_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void cze(OdDbOle2Frame_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czf(OdDbOrdinateDimensionBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czg(OdDbOrdinateDimension_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czh(OdDbPointBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    /// <summary>
    /// The ReallyBlank point variant goes through the same fbl call as the Blank and plain point
    /// variants around it.
    /// </summary>
    internal unsafe static void czj(OdDbPointReallyBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czl(OdDbPoint_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czn(OdDbPolyFaceMeshBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czp(OdDbPolyFaceMesh_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czr(OdDbPolygonMeshBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czt(OdDbPolygonMesh_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czv(OdDbPolylineBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czx(OdDbPolyline_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void czz(OdDbProxyEntity_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dab(OdDbRadialDimensionBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dad(OdDbRadialDimension_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void daf(OdDbRasterImage_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dah(OdDbRayBlank_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void daj(OdDbRay_Extracter_ptr_* a)
    {
        fbl((OdRxObject*)a);
    }

    /// <summary>
    /// From here on, the argument is the Support extracter type itself rather than a _ptr_ slot,
    /// but the recast and the fbl call are the same as above.
    /// </summary>
    internal unsafe static void dam(Support.OdDb2LineAngularDimension_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dap(Support.OdDb2dPolyline_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void das(Support.OdDb3PointAngularDimension_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dav(Support.OdDb3dPolyline_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void day(Support.OdDb3dSolid_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dbb(Support.OdDbAlignedDimension_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dbe(Support.OdDbArcAlignedText_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dbh(Support.OdDbArcDimension_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dbk(Support.OdDbArc_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dbn(Support.OdDbBlockReference_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dbq(Support.OdDbBody_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dbt(Support.OdDbCircle_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dbw(Support.OdDbDiametricDimension_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dbz(Support.OdDbEllipse_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    /// <summary>
    /// Takes the same Support.OdDbEntity_Extracter type that cvy, cvz and cwe receive.
    /// </summary>
    internal unsafe static void dcc(Support.OdDbEntity_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dcf(Support.OdDbFace_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dci(Support.OdDbFcf_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dcl(Support.OdDbHatch_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dco(Support.OdDbLeader_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dcr(Support.OdDbLine_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dcu(Support.OdDbMInsertBlock_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dcx(Support.OdDbMText_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dda(Support.OdDbMline_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void ddd(Support.OdDbOle2Frame_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void ddg(Support.OdDbOrdinateDimension_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void ddj(Support.OdDbPoint_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void ddm(Support.OdDbPolyFaceMesh_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void ddp(Support.OdDbPolygonMesh_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dds(Support.OdDbPolyline_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void ddv(Support.OdDbProxyEntity_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void ddx(Support.OdDbRadialDimension_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void ddz(Support.OdDbRasterImage_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void deb(Support.OdDbRay_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void ded(Support.OdDbRegion_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void def(Support.OdDbRotatedDimension_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void deh(Support.OdDbShape_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dej(Support.OdDbSolid_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void del(Support.OdDbSpline_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void den(Support.OdDbTable_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dep(Support.OdDbText_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void der(Support.OdDbTrace_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void det(Support.OdDbViewport_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dev(Support.OdDbWipeout_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    internal unsafe static void dex(Support.OdDbXline_Extracter* a)
    {
        fbl((OdRxObject*)a);
    }

    /// <summary>
    /// From here through dkb each extracter _ptr_ type has a pair of methods with empty bodies.
    /// Calls return at once and leave the slot untouched.
    /// </summary>
    internal unsafe static void dgs(OdDbRay_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dgt(OdDbRay_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dgu(OdDbRayBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dgv(OdDbRayBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dgw(OdDbRasterImage_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dgx(OdDbRasterImage_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dgy(OdDbRadialDimension_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dgz(OdDbRadialDimension_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dha(OdDbRadialDimensionBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dhb(OdDbRadialDimensionBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dhc(OdDbProxyEntity_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dhd(OdDbProxyEntity_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dhe(OdDbPolyline_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dhf(OdDbPolyline_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dhg(OdDbPolylineBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dhh(OdDbPolylineBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dhi(OdDbPolygonMesh_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dhj(OdDbPolygonMesh_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dhk(OdDbPolygonMeshBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dhl(OdDbPolygonMeshBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dhm(OdDbPolyFaceMesh_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dhn(OdDbPolyFaceMesh_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dho(OdDbPolyFaceMeshBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dhp(OdDbPolyFaceMeshBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dhq(OdDbPoint_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dhr(OdDbPoint_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dhs(OdDbPointReallyBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dht(OdDbPointReallyBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dhu(OdDbPointBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dhv(OdDbPointBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dhw(OdDbOrdinateDimension_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dhx(OdDbOrdinateDimension_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dhy(OdDbOrdinateDimensionBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dhz(OdDbOrdinateDimensionBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dia(OdDbOle2Frame_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dib(OdDbOle2Frame_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dic(OdDbMline_Extracter_ptr_* a)
    {
    }
    internal unsafe static void did(OdDbMline_Extracter_ptr_* a)
    {
    }

    internal unsafe static void die(OdDbMlineBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dif(OdDbMlineBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dig(OdDbMText_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dih(OdDbMText_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dii(OdDbMInsertBlock_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dij(OdDbMInsertBlock_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dik(OdDbMInsertBlockBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dil(OdDbMInsertBlockBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dim(OdDbLine_Extracter_ptr_* a)
    {
    }
    internal unsafe static void din(OdDbLine_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dio(OdDbLineBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dip(OdDbLineBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void diq(OdDbLeader_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dir(OdDbLeader_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dis(OdDbHatch_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dit(OdDbHatch_Extracter_ptr_* a)
    {
    }

    internal unsafe static void diu(OdDbFcf_Extracter_ptr_* a)
    {
    }
    internal unsafe static void div(OdDbFcf_Extracter_ptr_* a)
    {
    }

    internal unsafe static void diw(OdDbFcfBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dix(OdDbFcfBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void diy(OdDbFace_Extracter_ptr_* a)
    {
    }
    internal unsafe static void diz(OdDbFace_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dja(OdDbFaceBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djb(OdDbFaceBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void djc(OdDbEntity_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djd(OdDbEntity_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dje(OdDbEllipse_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djf(OdDbEllipse_Extracter_ptr_* a)
    {
    }

    internal unsafe static void djg(OdDbDiametricDimension_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djh(OdDbDiametricDimension_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dji(OdDbDiametricDimensionBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djj(OdDbDiametricDimensionBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void djk(OdDbCircle_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djl(OdDbCircle_Extracter_ptr_* a)
    {
    }

    internal unsafe static void djm(OdDbCircleBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djn(OdDbCircleBlank_Extracter_ptr_* a)
    {
    }

    internal unsafe static void djo(OdDbBody_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djp(OdDbBody_Extracter_ptr_* a)
    {
    }

    internal unsafe static void djq(OdDbBlockReference_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djr(OdDbBlockReference_Extracter_ptr_* a)
    {
    }

    internal unsafe static void djs(OdDbArc_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djt(OdDbArc_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dju(OdDbArcDimension_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djv(OdDbArcDimension_Extracter_ptr_* a)
    {
    }

    internal unsafe static void djw(OdDbArcAlignedText_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djx(OdDbArcAlignedText_Extracter_ptr_* a)
    {
    }

    internal unsafe static void djy(OdDbAlignedDimension_Extracter_ptr_* a)
    {
    }
    internal unsafe static void djz(OdDbAlignedDimension_Extracter_ptr_* a)
    {
    }

    internal unsafe static void dka(OdDbAlignedDimensionBlank_Extracter_ptr_* a)
    {
    }
    internal unsafe static void dkb(OdDbAlignedDimensionBlank_Extracter_ptr_* a)
    {
    }

    /// <summary>
    /// Works like cuv but hands off to dlr: the slot's value minus 16 is passed on, so 0x2040
    /// becomes 0x2030. The slot is not written.
    /// </summary>
    internal unsafe static void dlp(OdDbViewport_Extracter_ptr_* a)
    {
        dlr((*(long*)a) - 16L);
    }

    /// <summary>
    /// The transparency pointer is not read; the body is empty.
    /// </summary>
    internal unsafe static void dsl(OdCmTransparency* a)
    {
    }

    /// <summary>
    /// Recasts the device pointer to OdGsBaseVectorizeDevice* and passes the update rectangle to
    /// fnr unchanged.
    /// </summary>
    internal unsafe static void dst(Support.F3dDevice* a, OdGsDCRect* pUpdatedRect)
    {
        fnr((OdGsBaseVectorizeDevice*)a, pUpdatedRect);
    }

    /// <summary>
    /// Hands p to odrxFree; p must not be used after this call.
    /// </summary>
    internal unsafe static void dta(void* p)
    {
        odrxFree(p);
    }

    /// <summary>
    /// Forwards the context pointer to dtx unchanged.
    /// </summary>
    internal unsafe static void dtu(Support.F3dContext* a)
    {
        dtx(a);
    }

    /// <summary>
    /// The LayerInfo counterpart of ctf. A zero slot throws on conversion, a wrong target type
    /// throws InvalidCastException, and a null target returns null.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal unsafe static Obmevan.ForgeEngine.Dwf.Types.Common.LayerInfo duh(LayerInfo_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        return (Obmevan.ForgeEngine.Dwf.Types.Common.LayerInfo)handle.Target;
    }
    /// <summary>
    /// Frees the LayerInfo handle and zeroes the slot. A later duh, dvd or duw on this slot then
    /// throws at the GCHandle conversion.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal unsafe static void dui(LayerInfo_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        handle.Free();
        *(long*)a = 0;
    }

    /// <summary>
    /// Returns the dictionary held by the handle itself, not a copy. Entries added or removed
    /// through the result are seen by every other reader of the same slot.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal unsafe static IDictionary<string, Obmevan.ForgeEngine.Dwf.Types.Common.LayerInfo> duj(Layers_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        return (IDictionary<string, Obmevan.ForgeEngine.Dwf.Types.Common.LayerInfo>)handle.Target;
    }
    /// <summary>
    /// Releases the dictionary from the handle; the dictionary and its LayerInfo values are not
    /// disposed here.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal unsafe static void duk(Layers_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        handle.Free();
        *(long*)a = 0;
    }

    /// <summary>
    /// As with duj, the caller gets the same list instance the handle holds, so changes through it
    /// are shared.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal unsafe static IList<Obmevan.ForgeEngine.Dwf.Types.Common.LayerInfo> dul(Sublayers_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        return (IList<Obmevan.ForgeEngine.Dwf.Types.Common.LayerInfo>)handle.Target;
    }
    /// <summary>
    /// Zeroing after Free turns any later use of this slot into an exception rather than a read
    /// through a released handle.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal unsafe static void dum(Sublayers_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        handle.Free();
        *(long*)a = 0;
    }

    /// <summary>
    /// Casts the handle's target to the point-buffer interface. An object that does not implement
    /// it throws InvalidCastException rather than returning null.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal unsafe static Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry.IGeometryBufferPoint dun(F3dGeometryBufferPoint_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        return (Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry.IGeometryBufferPoint)handle.Target;
    }
    /// <summary>
    /// Frees the point-buffer handle; a buffer still reachable elsewhere stays alive, since only
    /// this handle's reference is dropped.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal unsafe static void duo(F3dGeometryBufferPoint_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        handle.Free();
        *(long*)a = 0;
    }

    /// <summary>
    /// Line-buffer getter with the same zero-slot and cast rules as the point-buffer one above.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal unsafe static Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry.IGeometryBufferLine dup(F3dGeometryBufferLine_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        return (Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry.IGeometryBufferLine)handle.Target;
    }
    /// <summary>
    /// After this, duz-style resets on the line slot would throw, so it must run after the last
    /// dva.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal unsafe static void duq(F3dGeometryBufferLine_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        handle.Free();
        *(long*)a = 0;
    }

    /// <summary>
    /// Mesh-buffer getter; the returned buffer is the live object held by the handle.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal unsafe static Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry.IGeometryBufferMesh dur(F3dGeometryBufferMesh_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        return (Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry.IGeometryBufferMesh)handle.Target;
    }
    /// <summary>
    /// Frees the mesh-buffer handle and zeroes the slot; the buffer is not disposed here.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal unsafe static void dus(F3dGeometryBufferMesh_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        handle.Free();
        *(long*)a = 0;
    }

    /// <summary>
    /// Returns the IContext held by the slot; a null target yields null.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal unsafe static Obmevan.ForgeEngine.Dwf.Types.F3d.IContext dut(IContext_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        return (Obmevan.ForgeEngine.Dwf.Types.F3d.IContext)handle.Target;
    }
    /// <summary>
    /// Frees the context handle last in its lifetime; dut and dvc on this slot cannot be used
    /// afterwards.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal unsafe static void duu(IContext_ptr_* a)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        handle.Free();
        *(long*)a = 0;
    }
    /// <summary>
    /// LayerInfo version of ctx. The old object is disposed only if it implements IDisposable and
    /// differs by reference from the new one.
    /// </summary>
    internal unsafe static void duw(LayerInfo_auto_ptr_* a, Obmevan.ForgeEngine.Dwf.Types.Common.LayerInfo _new_ptr)
    {
        // The object casts make this a reference check even if LayerInfo defines its own equality
        // operators.
        if ((object)duh((LayerInfo_ptr_*)a) != (object)_new_ptr)
        {
            if ((object)duh((LayerInfo_ptr_*)a) != null)
            {
                IDisposable disposable = duh((LayerInfo_ptr_*)a) as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
            // dvd reuses the existing handle, so passing null leaves a live handle whose target is
            // null.
            dvd((LayerInfo_ptr_*)a, _new_ptr);
        }
    }
    /// <summary>
    /// Dictionary reset. != on interface-typed operands compares references, matching the object
    /// casts in ctx and duw.
    /// </summary>
    internal unsafe static void dux(Layers_auto_ptr_* a, IDictionary<string, Obmevan.ForgeEngine.Dwf.Types.Common.LayerInfo> _new_ptr)
    {
        if (duj((Layers_ptr_*)a) != _new_ptr)
        {
            if (duj((Layers_ptr_*)a) != null)
            {
                // A plain Dictionary is not IDisposable, so for it the old map is just dropped
                // from the handle without any cleanup call.
                IDisposable disposable = duj((Layers_ptr_*)a) as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
            dve((Layers_ptr_*)a, _new_ptr);
        }
    }
    /// <summary>
    /// List reset with the same order: compare by reference, dispose the old list if it is
    /// disposable, then store the new one through dvf.
    /// </summary>
    internal unsafe static void duy(Sublayers_auto_ptr_* a, IList<Obmevan.ForgeEngine.Dwf.Types.Common.LayerInfo> _new_ptr)
    {
        if (dul((Sublayers_ptr_*)a) != _new_ptr)
        {
            if (dul((Sublayers_ptr_*)a) != null)
            {
                // A plain List is not IDisposable either, so disposal here only matters for list
                // types that implement it.
                IDisposable disposable = dul((Sublayers_ptr_*)a) as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
            dvf((Sublayers_ptr_*)a, _new_ptr);
        }
    }
    /// <summary>
    /// Point-buffer reset: the previous buffer is disposed before dvg stores the new one, so
    /// nothing may still be using the old buffer at this point.
    /// </summary>
    internal unsafe static void duz(F3dGeometryBufferPoint_auto_ptr_* a, Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry.IGeometryBufferPoint _new_ptr)
    {
        if (dun((F3dGeometryBufferPoint_ptr_*)a) != _new_ptr)
        {
            if (dun((F3dGeometryBufferPoint_ptr_*)a) != null)
            {
                IDisposable disposable = dun((F3dGeometryBufferPoint_ptr_*)a) as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
            dvg((F3dGeometryBufferPoint_ptr_*)a, _new_ptr);
        }
    }
    /// <summary>
    /// Line-buffer reset. Example: old buffer L1, new L2: L1.Dispose() runs if L1 is disposable,
    /// then dvh points the handle at L2. Passing L2 again does nothing.
    /// </summary>
    internal unsafe static void dva(F3dGeometryBufferLine_auto_ptr_* a, Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry.IGeometryBufferLine _new_ptr)
    {
        if (dup((F3dGeometryBufferLine_ptr_*)a) != _new_ptr)
        {
            if (dup((F3dGeometryBufferLine_ptr_*)a) != null)
            {
                IDisposable disposable = dup((F3dGeometryBufferLine_ptr_*)a) as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
            dvh((F3dGeometryBufferLine_ptr_*)a, _new_ptr);
        }
    }
    /// <summary>
    /// Mesh-buffer reset. Passing null disposes the current buffer and leaves the slot's handle
    /// pointing at null.
    /// </summary>
    internal unsafe static void dvb(F3dGeometryBufferMesh_auto_ptr_* a, Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry.IGeometryBufferMesh _new_ptr)
    {
        if (dur((F3dGeometryBufferMesh_ptr_*)a) != _new_ptr)
        {
            if (dur((F3dGeometryBufferMesh_ptr_*)a) != null)
            {
                IDisposable disposable = dur((F3dGeometryBufferMesh_ptr_*)a) as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
            dvi((F3dGeometryBufferMesh_ptr_*)a, _new_ptr);
        }
    }
    /// <summary>
    /// Context reset. The old context is disposed before dvj stores the new one, so the two are
    /// never both held by the slot.
    /// </summary>
    internal unsafe static void dvc(IContext_auto_ptr_* a, Obmevan.ForgeEngine.Dwf.Types.F3d.IContext _new_ptr)
    {
        if (dut((IContext_ptr_*)a) != _new_ptr)
        {
            if (dut((IContext_ptr_*)a) != null)
            {
                IDisposable disposable = dut((IContext_ptr_*)a) as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
            dvj((IContext_ptr_*)a, _new_ptr);
        }
    }
    /// <summary>
    /// LayerInfo setter used by duw. It changes only the handle's target, never the slot value, and
    /// returns a for chaining.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal unsafe static LayerInfo_ptr_* dvd(LayerInfo_ptr_* a, Obmevan.ForgeEngine.Dwf.Types.Common.LayerInfo t)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        handle.Target = t;
        return a;
    }
    /// <summary>
    /// Dictionary setter used by dux. The slot must already hold a live handle, since none is
    /// allocated here.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal unsafe static Layers_ptr_* dve(Layers_ptr_* a, IDictionary<string, Obmevan.ForgeEngine.Dwf.Types.Common.LayerInfo> t)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        handle.Target = t;
        return a;
    }
    /// <summary>
    /// List setter used by duy. Setting a null target keeps the handle allocated, so dum is still
    /// needed to release it.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal unsafe static Sublayers_ptr_* dvf(Sublayers_ptr_* a, IList<Obmevan.ForgeEngine.Dwf.Types.Common.LayerInfo> t)
    {
        IntPtr ptr = new IntPtr(*(long*)a);
        GCHandle handle = (GCHandle)ptr;
        handle.Target = t;
        return a;
    }
}
