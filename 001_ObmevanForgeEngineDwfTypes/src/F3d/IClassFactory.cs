/*
 * Extends the property factory with creators for the three geometry buffer kinds that the F3d
 * context's OnGeometry overloads accept.
 */
using Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry;

namespace Obmevan.ForgeEngine.Dwf.Types.F3d
{
    public interface IClassFactory : Props.IClassFactory
    {
        IGeometryBufferLine CreateGeometryBufferLine();
        IGeometryBufferMesh CreateGeometryBufferMesh();
        IGeometryBufferPoint CreateGeometryBufferPoint();
    }
}
