/*
 * A mutable float vector with three components; CameraInfo uses it for Position, Target and Up.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F3d.Common
{
    public class Vector3F
    {
        public Vector3F()
        {
        }

        public Vector3F(float x, float y, float z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public float X { get; set; }

        public float Y { get; set; }

        public float Z { get; set; }
    }
}
