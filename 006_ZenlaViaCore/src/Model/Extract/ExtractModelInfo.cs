/*
 * Plain holder for the model and component identifiers of an extract request; every value, ids
 * included, stays a string.
 */
namespace ZenlaVia.Core.Model.Extract
{
    /// <summary>
    /// 网页请求提取构件（extractModeGo）时带来的模型和构件
    /// </summary>
    public class ExtractModelInfo
    {
        public string Dbids { get; set; }
        public string ModelName { get; set; }
        public string Local3dsvfFullUrl { get; set; }
        public string ProjectId { get; set; }
        public string ModelId { get; set; }
    }
}
