/*
 * Tree node from the cloud platform; ToLvmDto copies id, version and URL and maps nodeName to
 * name, building a new LvmDto on each call.
 */
namespace ZenlaVia.Core.Model.Api
{
    /// <summary>
    /// 云平台模型树节点
    /// </summary>
    public class ModelTreeNodeVto
    {
        public long id { get; set; }
        public string nodeName { get; set; }
        public long modelVersion { get; set; }
        public string url { get; set; }

        public LvmDto ToLvmDto()
        {
            return new LvmDto { id = id, modelVersion = modelVersion, url = url, name = nodeName };
        }
    }
}
