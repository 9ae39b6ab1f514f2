/*
 * Data sent with install and uninstall progress events: the percent and the target paths.
 */
namespace RenreViaLoader.Core.Model
{
    /// <summary>
    /// 安装、卸载进度数据
    /// </summary>
    public class ModelData
    {
        public int Percent { get; set; }

        public InstallPathEntity InstallPathEntityItem { get; set; }
    }
}
