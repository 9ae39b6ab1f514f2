/*
 * Checks the 2D geometry types. Polygon2.In decides whether one outline lies in another by the
 * share of its points that fall inside, with edges and vertices counting as inside. Vector2's
 * arithmetic is checked, and so are Bounds2's growth and intersection.
 */
using System;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Common;
using Xunit;

namespace Obmevan.ForgeEngine.Dwf.Types.Tests
{
    public class GeometryTests
    {
        /// <summary>
        /// Builds an outline from flat x,y pairs; for example, Outline(0, 0, 10, 0) gives the
        /// points (0,0) and (10,0).
        /// </summary>
        private static Polygon2 Outline(params double[] xy)
        {
            var p = new Polygon2();
            for (int i = 0; i < xy.Length; i += 2) p.OnPoint(xy[i], xy[i + 1]);
            return p;
        }

        private static readonly Polygon2 Square = Outline(0, 0, 10, 0, 10, 10, 0, 10);

        [Fact]
        public void OutlineInsideAnotherIsIn()
        {
            Assert.True(Outline(1, 1, 2, 1, 2, 2).In(Square));
            Assert.False(Outline(20, 20, 21, 20, 21, 21).In(Square));
        }

        [Fact]
        public void OutlineNeedsSixtyPercentOfItsPointsInside()
        {
            // 3 of 5 inside is 60%, 2 of 5 is not; the bounds overlap in both cases.
            Assert.True(Outline(1, 1, 2, 2, 3, 3, 15, 5, 15, 6).In(Square));
            Assert.False(Outline(1, 1, 2, 2, 15, 4, 15, 5, 15, 6).In(Square));
        }

        [Fact]
        public void PointsOnEdgesAndVerticesCountAsInside()
        {
            Assert.True(Outline(0, 0, 10, 10, 5, 0, 0, 5, 10, 5).In(Square));
            // An outline with no points is never inside anything.
            Assert.False(new Polygon2().In(Square));
        }

        [Fact]
        public void VectorArithmetic()
        {
            // (3,4) has length 5, so clamping it to at most 2 scales it by 2/5 to give (1.2,1.6).
            var v = new Vector2(3, 4).clampLength(0, 2);
            Assert.Equal(1.2, v.x, 9);
            Assert.Equal(1.6, v.y, 9);
            // The angle is measured from the +x axis into 0..2π, so straight down is 1.5π;
            // rotating (1,0) a quarter turn about the origin gives (0,1), and a zero vector
            // normalizes to itself.
            Assert.Equal(1.5 * Math.PI, new Vector2(0, -1).angle(), 9);
            var r = new Vector2(1, 0).rotateAround(new Vector2(0, 0), Math.PI / 2);
            Assert.Equal(0, r.x, 9);
            Assert.Equal(1, r.y, 9);
            Assert.True(new Vector2(0, 0).normalize().equals(new Vector2(0, 0)));
            Assert.True(new Vector2(1, 2).add(new Vector2(3, 4)).sub(new Vector2(1, 1)).equals(new Vector2(3, 5)));
        }

        [Fact]
        public void BoundsExtendAndIntersect()
        {
            var a = new Bounds2();
            var b = new Bounds2();
            // A Bounds2 with no points intersects nothing, itself included; boxes that touch only
            // at the corner (5,5) count as intersecting, while a gap of 0.1 in x does not.
            Assert.False(a.IntersectsWith(a));
            a.Extend(0, 0); a.Extend(5, 5);
            b.Extend(5, 5); b.Extend(9, 9);
            Assert.True(a.IntersectsWith(b));
            var c = new Bounds2();
            c.Extend(5.1, 0); c.Extend(9, 4);
            Assert.False(a.IntersectsWith(c));
        }
    }
}
