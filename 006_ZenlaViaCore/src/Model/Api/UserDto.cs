/*
 * Plain data holder for the logged-in user; it has no behaviour of its own.
 */
namespace ZenlaVia.Core.Model.Api
{
    /// <summary>
    /// 登录用户
    /// </summary>
    public class UserDto
    {
        public long id { get; set; }
        public string loginid { get; set; }
        public string password { get; set; }
        public string lastname { get; set; }
        public string bdipCode { get; set; }
    }
}
