/*
 * A mutable 2D double vector with public x and y fields. Almost every method changes the instance
 * in place and returns it, so calls can be chained, as in v.sub(a).normalize(). Use clone to keep
 * the original before chaining. Polygon2 stores its outline points as these vectors.
 */
using System;
using System.Collections.Generic;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Common
{
    public class Vector2
    {
        public double x;
        public double y;

        public Vector2()
        {
        }

        public Vector2(double x, double y)
        {
            this.x = x;
            this.y = y;
        }

        public Vector2 set(double x, double y)
        {
            this.x = x;
            this.y = y;
            return this;
        }

        public Vector2 setScalar(double scalar)
        {
            this.x = scalar;
            this.y = scalar;
            return this;
        }

        public Vector2 setX(double x)
        {
            this.x = x;
            return this;
        }

        public Vector2 setY(double y)
        {
            this.y = y;
            return this;
        }

        /// <summary>
        /// Index 0 is x and index 1 is y; any other index throws ApplicationException, in
        /// getComponent as well.
        /// </summary>
        public Vector2 setComponent(int index, double value)
        {
            switch (index)
            {
                case 0:
                    this.x = value;
                    break;

                case 1:
                    this.y = value;
                    break;

                default:
                    throw new ApplicationException($"index is out of range: {index}");
            }
            return this;
        }

        public double getComponent(int index)
        {
            switch (index)
            {
                case 0:
                    return x;

                case 1:
                    return y;

                default:
                    throw new ApplicationException($"index is out of range: {index}");
            }
        }

        /// <summary>
        /// This is the only method here that returns a new vector; all the others return the
        /// receiver.
        /// </summary>
        public Vector2 clone()
        {
            return new Vector2(x, y);
        }

        public Vector2 copy(Vector2 v)
        {
            this.x = v.x;
            this.y = v.y;
            return this;
        }

        public Vector2 add(Vector2 v)
        {
            this.x += v.x;
            this.y += v.y;
            return this;
        }

        public Vector2 addScalar(double s)
        {
            this.x += s;
            this.y += s;
            return this;
        }

        /// <summary>
        /// Overwrites the current value instead of adding to it.
        /// </summary>
        public Vector2 addVectors(Vector2 a, Vector2 b)
        {
            this.x = a.x + b.x;
            this.y = a.y + b.y;
            return this;
        }

        public Vector2 addScaledVector(Vector2 v, double s)
        {
            this.x += v.x * s;
            this.y += v.y * s;

            return this;
        }

        public Vector2 sub(Vector2 v)
        {
            this.x -= v.x;
            this.y -= v.y;

            return this;
        }

        public Vector2 subScalar(double s)
        {
            this.x -= s;
            this.y -= s;

            return this;
        }

        public Vector2 subVectors(Vector2 a, Vector2 b)
        {
            this.x = a.x - b.x;
            this.y = a.y - b.y;

            return this;
        }

        public Vector2 multiply(Vector2 v)
        {
            this.x *= v.x;
            this.y *= v.y;

            return this;
        }

        public Vector2 multiplyScalar(double scalar)
        {
            x *= scalar;
            y *= scalar;

            return this;
        }

        /// <summary>
        /// A zero component in v gives an infinity or NaN through IEEE double division, without an
        /// exception.
        /// </summary>
        public Vector2 divide(Vector2 v)
        {
            x /= v.x;
            y /= v.y;

            return this;
        }

        /// <summary>
        /// Multiplies by the reciprocal, so a scalar of 0 turns the components into infinities, or
        /// NaN where a component is 0.
        /// </summary>
        public Vector2 divideScalar(double scalar)
        {
            return multiplyScalar(1 / scalar);
        }

        public Vector2 min(Vector2 v)
        {
            x = Math.Min(x, v.x);
            y = Math.Min(y, v.y);

            return this;
        }

        public Vector2 max(Vector2 v)
        {
            x = Math.Max(x, v.x);
            y = Math.Max(y, v.y);

            return this;
        }

        /// <summary>
        /// Math.Min is applied before Math.Max. For x = 5 with bounds 0 and 3, the steps give
        /// Min(3,5) = 3 and then Max(0,3) = 3.
        /// </summary>
        public Vector2 clamp(Vector2 min, Vector2 max)
        {
            // assumes min < max, componentwise

            this.x = Math.Max(min.x, Math.Min(max.x, this.x));
            this.y = Math.Max(min.y, Math.Min(max.y, this.y));

            return this;
        }

        public Vector2 clampScalar(double minVal, double maxVal)
        {
            Vector2 min = new Vector2(minVal, minVal);
            Vector2 max = new Vector2(maxVal, maxVal);

            return this.clamp(min, max);
        }

        /// <summary>
        /// Divides by the length and scales back up to the length clamped into [min, max]. For
        /// example, (3,4) has length 5, and clamping to [0,2] gives (0.6,0.8)*2 = (1.2,1.6). A zero
        /// vector divides by 1 and stays zero.
        /// </summary>
        public Vector2 clampLength(double min, double max)
        {
            double length = this.length();
            if (length == 0)
            {
                length = 1;
            }
            return this.divideScalar(length).multiplyScalar(Math.Max(min, Math.Min(max, length)));
        }

        public Vector2 floor()
        {
            this.x = Math.Floor(this.x);
            this.y = Math.Floor(this.y);

            return this;
        }

        public Vector2 ceil()
        {
            this.x = Math.Ceiling(this.x);
            this.y = Math.Ceiling(this.y);

            return this;
        }

        /// <summary>
        /// Math.Round defaults to rounding halves to the even neighbour, so 2.5 becomes 2 and 3.5
        /// becomes 4.
        /// </summary>
        public Vector2 round()
        {
            this.x = Math.Round(this.x);
            this.y = Math.Round(this.y);

            return this;
        }

        /// <summary>
        /// Truncates toward zero: -1.7 becomes -1 and 1.7 becomes 1.
        /// </summary>
        public Vector2 roundToZero()
        {
            this.x = (this.x < 0) ? Math.Ceiling(this.x) : Math.Floor(this.x);
            this.y = (this.y < 0) ? Math.Ceiling(this.y) : Math.Floor(this.y);
            return this;
        }

        public Vector2 negate()
        {
            this.x = -this.x;
            this.y = -this.y;
            return this;
        }

        public double dot(Vector2 v)
        {
            return this.x * v.x + this.y * v.y;
        }

        public double lengthSq()
        {
            return this.x * this.x + this.y * this.y;
        }

        public double length()
        {
            return Math.Sqrt(this.x * this.x + this.y * this.y);
        }

        public double manhattanLength()
        {
            return Math.Abs(this.x) + Math.Abs(this.y);
        }

        /// <summary>
        /// A length of 0 is replaced by 1, so the zero vector stays zero instead of becoming NaN.
        /// </summary>
        public Vector2 normalize()
        {
            double length = this.length();

            if (length == 0)
            {
                length = 1;
            }

            return this.divideScalar(length);
        }

        /// <summary>
        /// Atan2 returns a value in (-π, π], which is shifted into [0, 2π). For (0,-1), -π/2
        /// becomes 3π/2.
        /// </summary>
        public double angle()
        {
            double angle = Math.Atan2(this.y, this.x);

            if (angle < 0) angle += 2 * Math.PI;

            return angle;
        }

        public double distanceTo(Vector2 v)
        {
            return Math.Sqrt(this.distanceToSquared(v));
        }

        public double distanceToSquared(Vector2 v)
        {
            double dx = this.x - v.x;
            double dy = this.y - v.y;

            return dx * dx + dy * dy;
        }

        public double manhattanDistanceTo(Vector2 v)
        {
            return Math.Abs(this.x - v.x) + Math.Abs(this.y - v.y);
        }

        /// <summary>
        /// It goes through normalize, so a zero vector stays zero whatever length is asked for.
        /// </summary>
        public Vector2 setLength(double length)
        {
            return this.normalize().multiplyScalar(length);
        }

        /// <summary>
        /// Alpha 0 leaves the vector unchanged, 1 gives v, and 0.5 gives the midpoint. Values
        /// outside [0,1] extrapolate.
        /// </summary>
        public Vector2 lerp(Vector2 v, double alpha)
        {
            this.x += (v.x - this.x) * alpha;
            this.y += (v.y - this.y) * alpha;

            return this;
        }

        /// <summary>
        /// Computes (v2 - v1) * alpha + v1 in the receiver, overwriting its previous value.
        /// </summary>
        public Vector2 lerpVectors(Vector2 v1, Vector2 v2, double alpha)
        {
            return this.subVectors(v2, v1).multiplyScalar(alpha).add(v1);
        }

        /// <summary>
        /// Compares exactly, with no tolerance.
        /// </summary>
        public bool equals(Vector2 v)
        {
            return ((v.x == this.x) && (v.y == this.y));
        }

        /// <summary>
        /// Reads the elements at offset and offset+1, so the list needs at least offset+2 items.
        /// </summary>
        public Vector2 fromArray(IList<double> array, int offset = 0)
        {
            x = array[offset + 0];
            y = array[offset + 1];

            return this;
        }

        /// <summary>
        /// A null list is replaced by a new list of offset+2 zeros. A list that is passed in must
        /// already hold offset+2 elements, because assigning through the indexer does not grow a
        /// List.
        /// </summary>
        public IList<double> toArray(IList<double> array, int offset = 0)
        {
            if (array == null)
            {
                array = new List<double>(new double[offset + 2]);
            }
            array[offset + 0] = x;
            array[offset + 1] = y;

            return array;
        }

        /// <summary>
        /// Moves the point so the center is the origin, rotates it counterclockwise by angle
        /// radians, and moves it back. For example, (1,0) rotated about (0,0) by π/2 gives about
        /// (0,1). The locals hide the fields, so the fields are written through this.
        /// </summary>
        public Vector2 rotateAround(Vector2 center, double angle)
        {
            double cos = Math.Cos(angle);
            double sin = Math.Sin(angle);

            double x = this.x - center.x;
            double y = this.y - center.y;

            this.x = x * cos - y * sin + center.x;
            this.y = x * sin + y * cos + center.y;

            return this;
        }
    }
}
