/*
 * Text drawable with a position and string, settable bounds and overscore and underscore options,
 * a read-only list of child drawables and a bounding box, and a group of mesh callbacks that take
 * vertex indices and integer coordinates.
 */
using System.Collections.Generic;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables.TextOptions;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Drawables
{
    public interface IText : IDrawable
    {
        ILogicalPoint Position { get; set; }
        string String { get; set; }

        /// <summary>
        /// <para>Options for bounding shape. </para>
        /// </summary>
        ITextOptionBounds Bounds { get; set; }

        ITextOptionOverscore OverScorePositions { get; set; }
        ITextOptionUnderscore UnderScorePositions { get; set; }

        IList<IDrawable> Items { get; }
        ILogicalBox BoundingBox { get; }

        /// <summary>
        /// MeshStart and MeshEnd are named as a pair; the vertex and triangle calls refer to
        /// vertices by integer index, and triangles by three such indices.
        /// </summary>
        void MeshStart();
        bool MeshHasVectexData(int v);
        void MeshOnVectexData(int v, int x, int y);
        void MeshOnTriangle(int v1, int v2, int v3);
        void MeshEnd();
    }
}
