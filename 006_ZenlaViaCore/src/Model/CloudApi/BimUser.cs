/*
 * Plain data holder; the license fields arrive as strings and an int, with no parsing done here.
 */
namespace ZenlaVia.Core.Model.CloudApi
{
    /// <summary>
    /// 云平台账号的授权：绑定的机器编号(逗号分隔)、可绑定数、授权截止时间
    /// </summary>
    public class BimUser
    {
        public string hardId { get; set; }
        public int bindNumber { get; set; }
        public string authorizedTime { get; set; }
    }
}
