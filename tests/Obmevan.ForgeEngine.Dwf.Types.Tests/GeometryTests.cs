using Obmevan.ForgeEngine.Dwf.Types.F2d.Common;
using Xunit;

namespace Obmevan.ForgeEngine.Dwf.Types.Tests
{
    public class GeometryTests
    {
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
            Assert.False(new Polygon2().In(Square));
        }

        [Fact]
        public void BoundsExtendAndIntersect()
        {
            var a = new Bounds2();
            var b = new Bounds2();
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
