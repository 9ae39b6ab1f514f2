/*
 * Declares a builder fed 2D vertices by source index and triangles as three vertex indices, which
 * then yields an IPolytriangle.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface IPolytriangleBuilder
    {
        void Reset();

        bool HasVertexData(int sourceVertexIndex);
        void OnVertexData(int sourceVertexIndex, double x, double y);

        void OnTriangle(int v1, int v2, int v3);

        bool IsEmpty();

        IPolytriangle GetPolytriangle();
    }
}
