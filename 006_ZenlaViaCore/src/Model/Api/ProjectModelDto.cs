using System.Collections.Generic;

namespace ZenlaVia.Core.Model.Api
{
    /// <summary>
    /// 项目及其模型
    /// </summary>
    public class ProjectModelDto
    {
        public long id { get; set; }
        public string name { get; set; }
        public List<LvmDto> lvmList { get; set; }
    }
}
