/*
 * One model version from the platform, with a helper that joins id and version into a single
 * string key.
 */
namespace ZenlaVia.Core.Model.Api
{
    /// <summary>
    /// 轻量化模型（一个版本）
    /// </summary>
    public class LvmDto
    {
        public long id { get; set; }
        public long modelVersion { get; set; }
        public string url { get; set; }
        public string name { get; set; }

        /// <summary>
        /// 模型与版本的键，如 "12_3"
        /// </summary>
        public string GetIdModelVersoinKey()
        {
            // The underscore keeps pairs such as 1/23 and 12/3 apart, giving "1_23" and "12_3".
            return id + "_" + modelVersion;
        }
    }
}
