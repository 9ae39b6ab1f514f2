using System;
using System.Diagnostics;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Log
{
    public class BrowserHelper
    {
        /// <summary>
        /// Opens the url in the default browser (WebBrowserUtil.OpenUrl; xdg-open on Linux, where the shell can't);
        /// false when it can't.
        /// </summary>
        public static bool OpenBrowserUrl(string url)
        {
            try
            {
                WebBrowserUtil.OpenUrl(url);
                return true;
            }
            catch (Exception ex)
            {
                if (Environment.OSVersion.Platform == PlatformID.Unix)
                {
                    try
                    {
                        Process.Start(new ProcessStartInfo("xdg-open", url) { UseShellExecute = false });
                        return true;
                    }
                    catch (Exception)
                    {
                    }
                }
                LogService.Log("OpenBrowserUrl: " + url, ex.Message);
                return false;
            }
        }
    }
}
