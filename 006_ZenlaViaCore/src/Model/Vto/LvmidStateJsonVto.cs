namespace ZenlaVia.Core.Model.Vto
{
    /// <summary>
    /// With default Newtonsoft.Json settings, the JSON keys are these property names exactly as
    /// written.
    /// </summary>
    public class LvmidStateJsonVto
    {
        /// <summary>
        /// 本地模型库编号
        /// </summary>
        public long lvmidValue { get; set; }

        /// <summary>
        /// 本地模型库更新或资料完成状态
        /// </summary>
        public string downStateValue { get; set; }
    }
}
