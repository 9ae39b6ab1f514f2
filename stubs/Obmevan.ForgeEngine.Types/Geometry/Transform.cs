// Stand-in for the maker's engine (Obmevan.ForgeEngine.Types), which can't be had here: a 4x4 affine transform (row-major, column vectors).
using System.Linq;

namespace Obmevan.ForgeEngine.Types.Geometry
{
    public class Transform
    {
        public double[] Elements { get; set; } = { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1 };

        public void SetUniformScaleRotationTranslation(float scale, QuaternionF rotation, Vector3D translation)
        {
            double x = rotation.X, y = rotation.Y, z = rotation.Z, w = rotation.W;
            double[] r =
            {
                1 - 2 * (y * y + z * z), 2 * (x * y - z * w), 2 * (x * z + y * w),
                2 * (x * y + z * w), 1 - 2 * (x * x + z * z), 2 * (y * z - x * w),
                2 * (x * z - y * w), 2 * (y * z + x * w), 1 - 2 * (x * x + y * y)
            };
            double[] t = { translation.X, translation.Y, translation.Z };
            for (int i = 0; i < 3; i++)
            {
                for (int j = 0; j < 3; j++)
                    Elements[i * 4 + j] = r[i * 3 + j] * scale;
                Elements[i * 4 + 3] = t[i];
            }
            Elements[12] = Elements[13] = Elements[14] = 0;
            Elements[15] = 1;
        }

        /// <summary>this * other (other applied first).</summary>
        public Transform Multiply(Transform other)
        {
            var m = new Transform();
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++)
                    m.Elements[i * 4 + j] = Enumerable.Range(0, 4).Sum(k => Elements[i * 4 + k] * other.Elements[k * 4 + j]);
            return m;
        }

        public override bool Equals(object obj)
        {
            var t = obj as Transform;
            return t != null && t.Elements.SequenceEqual(Elements);
        }

        public override int GetHashCode()
        {
            return Elements.Aggregate(17, (h, e) => h * 31 + e.GetHashCode());
        }
    }
}
