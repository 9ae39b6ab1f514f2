// Stand-in for the maker's engine (Obmevan.ForgeEngine.Types), which can't be had here: a viewpoint.
using Obmevan.ForgeEngine.Types.Geometry;

namespace Obmevan.ForgeEngine.Types.Misc
{
    public class Camera
    {
        public Vector3D Position { get; set; } = new Vector3D();
        public Vector3D Target { get; set; } = new Vector3D();
        public Vector3D Up { get; set; } = new Vector3D(0, 0, 1);

        public Camera Clone()
        {
            return new Camera
            {
                Position = new Vector3D(Position.X, Position.Y, Position.Z),
                Target = new Vector3D(Target.X, Target.Y, Target.Z),
                Up = new Vector3D(Up.X, Up.Y, Up.Z)
            };
        }
    }
}
