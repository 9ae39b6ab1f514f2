using System.Collections.Generic;

namespace RenreVia.BimEngine.Revit.Core.Model
{
    /// <summary>
    /// 判断用户针对上传文件拥有操作权限
    /// </summary>
    public class ModelAuthorityEntity
    {
        /// <summary>
        /// 拥有权限，可以上传
        /// </summary>
        public bool bePermit { get; set; }

        /// <summary>
        /// 如果收到没有权限的提醒，返回指定修改权限的人员列表
        /// </summary>
        public List<object> hrmList{ get; set; }
    }
}
