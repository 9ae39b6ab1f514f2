using Obmevan.ForgeEngine.Dwf.Types.F3d.Common;

namespace Obmevan.ForgeEngine.Dwf.Types.F3d
{
    /// <summary>
    /// A 3D view camera looking from Position toward Target, with Up fixing roll. IsPerspective
    /// decides whether Fov or OrthoScale is the one in use.
    /// </summary>
    public class CameraInfo
    {
        /// <summary>
        /// 是否透视。true: 透视。false: 正交
        /// </summary>
        public bool IsPerspective { get; set; }

        /// <summary>
        /// 位置
        /// </summary>
        public Vector3F Position { get; set; }

        /// <summary>
        /// 目标
        /// </summary>
        public Vector3F Target { get; set; }

        /// <summary>
        /// 方向
        /// </summary>
        public Vector3F Up { get; set; }

        /// <summary>
        /// 纵/横比
        /// </summary>
        public float Aspect { get; set; }

        /// <summary>
        /// 视场角。当为透视视口时，该字段有效
        /// </summary>
        public float Fov { get; set; }

        /// <summary>
        /// 正交尺寸。当为正交视口时，该字段有效
        /// </summary>
        public float OrthoScale { get; set; }
    }
}
