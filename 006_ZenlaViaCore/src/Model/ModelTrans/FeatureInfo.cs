/*
 * Mutable pair of a feature type and whether it is selected.
 */
namespace ZenlaVia.Core.Model.ModelTrans
{
    /// <summary>
    /// 转换功能项（选中的进入 --features）
    /// </summary>
    public class FeatureInfo
    {
        public FeatureType Type { get; set; }
        public bool Selected { get; set; }
    }
}
