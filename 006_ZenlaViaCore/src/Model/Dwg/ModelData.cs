/*
 * Progress payload that accumulates succeeded and failed file names. The counts and the joined
 * text are read from the lists on each access, so they reflect every append made so far.
 */
using System.Collections.Generic;

namespace ZenlaVia.Core.Model.Dwg
{
    /// <summary>
    /// 转换/提取/迁移进度事件的数据：百分比及成功、失败的文件
    /// </summary>
    public class ModelData
    {
        public int Percent { get; set; }
        /// <summary>
        /// Get-only, so the lists can be added to but never replaced.
        /// </summary>
        public List<string> SucessList { get; } = new List<string>();
        public List<string> FailList { get; } = new List<string>();

        public int SuccessCount
        {
            get { return SucessList.Count; }
        }

        public int FailCount
        {
            get { return FailList.Count; }
        }

        /// <summary>
        /// 失败的文件，以", "隔开（与选择文件时的显示相同）
        /// </summary>
        public string FailListStr
        {
            // An empty FailList gives an empty string.
            get { return string.Join(", ", FailList); }
        }

        public void AppendSuccess(string file)
        {
            SucessList.Add(file);
        }

        public void AppendFail(string file)
        {
            FailList.Add(file);
        }
    }
}
