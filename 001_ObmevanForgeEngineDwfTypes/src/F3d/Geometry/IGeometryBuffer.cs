/*
 * Base contract for 3D geometry buffers, cleared through Reset and tested with IsEmpty.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry
{
    public interface IGeometryBuffer
    {
        void Reset();
        bool IsEmpty();
    }
}
