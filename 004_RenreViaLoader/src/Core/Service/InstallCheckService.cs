/*
 * Reports whether a first- or second-generation installer left an install record, by asking
 * RegistryKeyUtil for each entry and testing the result for null. The lazy singleton is created on
 * first access, without locking.
 */
using RenreViaLoader.Core.Utils;

namespace RenreViaLoader.Core.Service
{
    /// <summary>
    /// 检查已安装的 RenreVia（一代、二代安装程序）
    /// </summary>
    public class InstallCheckService
    {
        private static InstallCheckService instance;
        public static InstallCheckService Instance
        {
            get
            {
                if (instance == null)
                    instance = new InstallCheckService();
                return instance;
            }
        }

        public bool HasInstallOne()
        {
            return RegistryKeyUtil.ReadInstallRenreViaOne() != null;
        }

        public bool HasInstallTwo()
        {
            return RegistryKeyUtil.ReadInstallRenreViaTwo() != null;
        }
    }
}
