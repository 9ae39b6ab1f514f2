// Stand-in for the maker's licence library (Obmevan.Libs.License), which can't be had here.
// It ALWAYS refuses: no licence is ever activated on this machine, and nothing can make it pass.
namespace Obmevan.Libs.License.Types
{
    /// <summary>
    /// Licence state of one product on this machine (read by ZenlaVia.Core's BimApp/BimDwgApp and the plug-ins' App).
    /// </summary>
    public class LicenseInfo
    {
        public LicenseInfo(string product)
        {
            Product = product;
        }

        public string Product { get; }

        /// <summary>Always false in this stand-in.</summary>
        public bool IsActivated
        {
            get { return false; }
        }
    }
}
