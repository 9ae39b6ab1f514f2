/*
 * A triangle mesh buffer: positions, normals and texture coordinates arrive per source vertex
 * index, and triangles arrive as three indices. Results are read back as counts and arrays, with
 * HasNormal and HasTexture flagging the optional vertex attributes.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry
{
    public interface IGeometryBufferMesh : IGeometryBuffer
    {
        bool HasNormal { get; set; }
        bool HasTexture { get; set; }
        int VertexCount { get; }
        int TriangleCount { get; }
        int[] TriangleData { get; }
        double[] VertexData { get; }
        double[] VertexNormal { get; }
        double[] VertexTexture { get; }

        bool HasVertexData(int sourceVertexIndex);

        void OnVertexData(int sourceVertexIndex, double x, double y, double z);
        void OnVertexNormal(int sourceVertexIndex, double x, double y, double z);
        void OnVertexTexture(int sourceVertexIndex, double u, double v);
        void OnTriangle(int v1, int v2, int v3);
    }
}
