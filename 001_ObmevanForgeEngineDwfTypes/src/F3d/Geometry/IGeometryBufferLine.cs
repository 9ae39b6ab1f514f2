/*
 * A line buffer that takes xyz vertices keyed by source index. Lines arrive either as raw
 * coordinate arrays or as vertex index lists, each with a vertex count, and are read back through
 * the counts and arrays.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry
{
    public interface IGeometryBufferLine : IGeometryBuffer
    {
        int VertexCount { get; }
        int LineCount { get; }
        int[] LineData { get; }
        double[] VertexData { get; }

        bool HasVertexData(int sourceVertexIndex);
        void OnVertexData(int sourceVertexIndex, double x, double y, double z);
        void OnLine(int vertexCount, double[] vertexData);
        void OnLine(int vertexCount, int[] vertexIndexList);
    }
}
