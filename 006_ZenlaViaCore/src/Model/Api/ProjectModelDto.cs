/*
 * Groups a project with the list of model versions it holds.
 */
using System.Collections.Generic;

namespace ZenlaVia.Core.Model.Api
{
    /// <summary>
    /// 项目（prj）及其模型
    /// </summary>
    public class ProjectModelDto
    {
        public ProjectDto prj { get; set; }
        public List<LvmDto> lvmList { get; set; }
    }
}
