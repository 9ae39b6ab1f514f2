namespace ZenlaVia.Core.Model.Api
{
    /// <summary>
    /// 项目（我的模型列表中每一项的 prj 节点，项目列表的一行）
    /// </summary>
    public class ProjectDto
    {
        public long id { get; set; }
        public string name { get; set; }
    }
}
