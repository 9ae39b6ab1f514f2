/*
 * Tracks the axis-aligned box of a set of 2D points and uses it to decide whether one polygon lies
 * mostly inside another. Polygon2.OnPoint appends each point to Points and grows Bounds in the
 * same call, so the box matches the point list only when points arrive through OnPoint.
 * Polygon2.In first rejects polygons whose boxes do not overlap, then runs a crossing-count test
 * on every point of this polygon against the other polygon's outline and accepts when at least 60%
 * of them fall inside or on it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Common
{
    public class Bounds2
    {
        private double _MinX;
        private double _MinY;
        private double _MaxX;
        private double _MaxY;

        /// <summary>
        /// Starts inverted so that the first Extend sets both min and max to that point; until then
        /// MinX exceeds MaxX, which makes an empty box fail every IntersectsWith test.
        /// </summary>
        public Bounds2()
        {
            _MinX = double.MaxValue;
            _MinY = double.MaxValue;
            _MaxX = double.MinValue;
            _MaxY = double.MinValue;
        }

        /// <summary>
        /// Separate ifs rather than else-if, so a single point can move both the min and the max;
        /// the first point (3, 4) sets all four fields.
        /// </summary>
        public void Extend(double x, double y)
        {
            if (x < _MinX)
            {
                _MinX = x;
            }
            if (x > _MaxX)
            {
                _MaxX = x;
            }

            if (y < _MinY)
            {
                _MinY = y;
            }
            if (y > _MaxY)
            {
                _MaxY = y;
            }
        }

        /// <summary>
        /// Builds the overlap rectangle from the larger of the two mins and the smaller of the two
        /// maxes, and reports overlap when it is not inverted. Touching edges count: x ranges [0,2]
        /// and [2,5] give left 2 and right 2, so the result is true.
        /// </summary>
        public bool IntersectsWith(Bounds2 rect)
        {
            double left = (_MinX < rect._MinX) ? rect._MinX : _MinX;
            double top = (_MinY < rect._MinY) ? rect._MinY : _MinY;

            double right = (_MaxX > rect._MaxX) ? rect._MaxX : _MaxX;
            double bottom = (_MaxY > rect._MaxY) ? rect._MaxY : _MaxY;

            return !(left > right || top > bottom);
        }
    }

    public class Polygon2
    {
        public List<Vector2> Points { get; } = new List<Vector2>();

        public Bounds2 Bounds { get; } = new Bounds2();

        public List<Polygon2> Children { get; } = new List<Polygon2>();

        /// <summary>
        /// The PointF floats are widened to double before they are stored.
        /// </summary>
        public void OnPoint(PointF p)
        {
            OnPoint(p.X, p.Y);
        }

        public void OnPoint(double x, double y)
        {
            Points.Add(new Vector2(x, y));

            Bounds.Extend(x, y);
        }

        /// <summary>
        /// An empty point list gives an empty box, which never intersects, so it returns false.
        /// Otherwise the threshold is fractional: with 5 points it needs 3 hits, since 3 &gt;= 3.0.
        /// </summary>
        public bool In(Polygon2 path)
        {
            if (!Bounds.IntersectsWith(path.Bounds))
            {
                return false;
            }

            return Points.Count(x => IsPointInsidePolygon(x, path.Points)) >= 0.6 * Points.Count;
        }

        /// <summary>
        /// Crossing-number test. Each non-horizontal edge whose y span covers the point flips the
        /// result when the edge lies to the point's left. A point on any edge or vertex returns
        /// true at once. An empty polygon returns false.
        /// </summary>
        private static bool IsPointInsidePolygon(Vector2 inPt, IList<Vector2> inPolygon)
        {
            int cc = inPolygon.Count;
            bool result = false;
            // Starting at the last index pairs the last vertex with the first, which closes the
            // outline; the loop update then keeps upPt one index behind ii.
            int upPt = cc - 1;
            Vector2 iPt;
            Vector2 jPt;
            double dxx;
            double dyy;
            double crossProd;

            for (int ii = 0; ii < cc; upPt = ii++)
            {
                iPt = inPolygon[ii];
                jPt = inPolygon[upPt];

                dxx = jPt.x - iPt.x;
                dyy = jPt.y - iPt.y;
                // With double.Epsilon as the bound, this branch takes any edge whose dy is
                // nonzero.
                if (Math.Abs(dyy) > double.Epsilon)
                {
                    // Swaps the ends so that iPt is the lower end and dyy is positive, which lets
                    // the span test and the cross-product sign below work for both edge
                    // directions.
                    if (dyy < 0)
                    {
                        iPt = inPolygon[upPt];
                        dxx = -dxx;
                        jPt = inPolygon[ii];
                        dyy = -dyy;
                    }
                    // The span test is inclusive at both ends. The lower end is handled below so
                    // that a vertex shared by two edges is counted only once.
                    if ((inPt.y < iPt.y) || (inPt.y > jPt.y))
                    {
                        continue;
                    }
                    else
                    {
                        // At an edge's lower end the point is only tested for lying exactly on
                        // that vertex. It is never counted as a crossing here, so the crossing at
                        // that height is taken from the neighbouring edge's upper end instead.
                        if (inPt.y == iPt.y)
                        {
                            if (inPt.x == iPt.x)
                            {
                                return true;
                            }
                        }
                        else
                        {
                            // Equals minus the cross product of the edge vector and (point - lower
                            // end). For the edge (0,0)-(0,2) and the point (1,1) it gives 2 > 0,
                            // which means the edge lies to the left of the point and the result
                            // flips.
                            crossProd = dyy * (inPt.x - iPt.x) - dxx * (inPt.y - iPt.y);
                            if (crossProd == 0)
                            {
                                return true;
                            }
                            else if (crossProd > 0)
                            {
                                result = !result;
                            }
                        }
                    }
                }
                else if (inPt.y == iPt.y && (jPt.x <= inPt.x && inPt.x <= iPt.x || iPt.x <= inPt.x && inPt.x <= jPt.x))
                {
                    // On a horizontal edge the point counts as inside when it shares the edge's y
                    // and lies between its x ends, in either order.
                    return true;
                }
            }
            return result;
        }
    }
}
