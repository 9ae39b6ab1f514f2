// Stand-in for the maker's engine (Obmevan.ForgeEngine.Types), which can't be had here: a 3D vector, also used as an RGB colour (0..1).
namespace Obmevan.ForgeEngine.Types.Geometry
{
    public class Vector3D
    {
        public Vector3D()
        {
        }

        public Vector3D(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        /// <summary>Colour 0xRRGGBB as (r, g, b) in 0..1.</summary>
        public static Vector3D FromColor(int rgb)
        {
            return new Vector3D(((rgb >> 16) & 0xFF) / 255.0, ((rgb >> 8) & 0xFF) / 255.0, (rgb & 0xFF) / 255.0);
        }

        public static Vector3D FromColor(System.Drawing.Color color)
        {
            return FromColor(color.ToArgb() & 0xFFFFFF);
        }

        public override bool Equals(object obj)
        {
            var v = obj as Vector3D;
            return v != null && v.X == X && v.Y == Y && v.Z == Z;
        }

        public override int GetHashCode()
        {
            return X.GetHashCode() ^ (Y.GetHashCode() * 397) ^ (Z.GetHashCode() * 7919);
        }
    }
}
