// Stand-in for the maker's engine (Obmevan.ForgeEngine.Types), which can't be had here: a rotation; new QuaternionF() is no rotation.
namespace Obmevan.ForgeEngine.Types.Geometry
{
    public class QuaternionF
    {
        public float X { get; set; }
        public float Y { get; set; }
        public float Z { get; set; }
        public float W { get; set; } = 1;
    }
}
