/*
 * Plain proxy settings with a string Kind code and optional credentials; it has no behaviour of
 * its own.
 */
namespace ZenlaVia.Core.Model.Conf
{
    /// <summary>
    /// 代理设置：Kind "2" 系统代理，"3" 系统代理并使用下列账号
    /// </summary>
    public class ProxySetEntity
    {
        public string Kind { get; set; }
        public string Name { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public string Domain { get; set; }
    }
}
