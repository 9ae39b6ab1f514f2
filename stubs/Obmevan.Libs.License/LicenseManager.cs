// Stand-in for the maker's licence library (Obmevan.Libs.License), which can't be had here.
// It ALWAYS refuses: every product reads as not activated and every session as invalid.
//   ZenlaVia.Core (BimApp/BimDwgApp) calls GetLicenseInfo and CreateSession;
//   the Navisworks and Revit plug-ins' App glue calls GetLicenseInfo, CreateSession (LicenseSession.IsValid)
//   and ShowLicenseDialog(owner).
using System.Windows.Forms;
using Obmevan.Libs.License.Types;

namespace Obmevan.Libs.License
{
    public static class LicenseManager
    {
        /// <summary>
        /// Reads the licence of a product on this machine. Never activated here.
        /// </summary>
        public static LicenseInfo GetLicenseInfo(string product, bool refresh = false)
        {
            return new LicenseInfo(product);
        }

        /// <summary>
        /// Opens a licence session for a product. Never valid here.
        /// </summary>
        public static LicenseSession CreateSession(string product)
        {
            return new LicenseSession(product);
        }

        /// <summary>
        /// Shows the licence state of a product; there is no activation here, so it only tells the user so.
        /// </summary>
        public static DialogResult ShowLicenseDialog(IWin32Window owner, string product)
        {
            return MessageBox.Show(owner, product + ": not activated on this machine.", "License", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }
    }
}
