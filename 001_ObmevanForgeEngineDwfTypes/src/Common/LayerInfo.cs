namespace Obmevan.ForgeEngine.Dwf.Types.Common
{
    /// <summary>
    /// 图层信息
    /// </summary>
    public class LayerInfo
    {
        /// <summary>
        /// 图层ID
        /// </summary>
        public int Id { get; set; }

        /// <summary>
        /// 图层名称
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// 是否显示
        /// </summary>
        public bool Visible { get; set; }

        /// <summary>
        /// 颜色值
        /// </summary>
        public uint Color { get; set; }

        /// <summary>
        /// 透明度
        /// </summary>
        public byte Alpha { get; set; }
    }
}
