/*
 * A point buffer fed one xyz coordinate per OnPoint call, exposing PointCount and VertexData.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry
{
    public interface IGeometryBufferPoint : IGeometryBuffer
    {
        int PointCount { get; }
        double[] VertexData { get; }

        void OnPoint(double x, double y, double z);
    }
}
