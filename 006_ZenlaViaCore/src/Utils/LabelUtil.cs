/*
 * Turns values into short Chinese display labels. One marks whether a string has content; the
 * other reports a model download's state, checking full download, then offline import, then
 * percentage.
 */
using ZenlaVia.Core.Model.Down;

namespace ZenlaVia.Core.Utils
{
    public class LabelUtil
    {
        /// <summary>
        /// 是否包含
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static string Get是否包含(string s)
        {
            // Null or empty text shows "-". Any other text, even whitespace, shows the fixed
            // label.
            return string.IsNullOrEmpty(s) ? "-" : "包含";
        }
        /// <summary>
        /// 获取下载状态或进度
        /// </summary>
        /// <param name="lvmModelDownState"></param>
        /// <returns></returns>
        public static string Get下载状态或进度(ModelDownState lvmModelDownState)
        {
            // A null state is shown with the still-downloading label rather than treated as an
            // error.
            if (lvmModelDownState == null)
                return "下载中";

            // A full download wins over an offline import. When neither flag is set, a
            // FileDownPercent of 42 shows "42%".
            if (lvmModelDownState.IsFileDownAll)
            {
                return "已全部下载";
            }
            else if (lvmModelDownState.IsLoadedOffline)
            {
                return "已导入离线模型";
            }
            else
            {
                return lvmModelDownState.FileDownPercent + "%";
            }
        }
    }
}
