// Stand-in for the maker's licence library (Obmevan.Libs.License), which can't be had here.
// It ALWAYS refuses: a session is never valid.
using System;

namespace Obmevan.Libs.License.Types
{
    /// <summary>
    /// A licence session held while the engine works (used with `using`).
    /// </summary>
    public class LicenseSession : IDisposable
    {
        public LicenseSession(string product)
        {
            Product = product;
        }

        public string Product { get; }

        /// <summary>Always false in this stand-in.</summary>
        public bool IsValid
        {
            get { return false; }
        }

        public void Dispose()
        {
        }
    }
}
