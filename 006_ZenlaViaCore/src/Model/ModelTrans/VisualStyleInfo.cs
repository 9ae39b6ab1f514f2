namespace ZenlaVia.Core.Model.ModelTrans
{
    /// <summary>
    /// 显示样式（转换命令的 --visualstyle 取 Key）
    /// </summary>
    public class VisualStyleInfo
    {
        public string Key { get; set; }
    }
}
