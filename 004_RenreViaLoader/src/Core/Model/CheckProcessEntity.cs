/*
 * Result of one running-program check: whether a match was found, plus its message.
 */
namespace RenreViaLoader.Core.Model
{
    /// <summary>
    /// 运行中程序的检查结果
    /// </summary>
    public class CheckProcessEntity
    {
        public bool HasExe { get; set; }

        public string ErrorMsg { get; set; }
    }
}
