/*
 * Hands a URL to Process.Start so the shell opens it.
 */
namespace RenreViaLoader.Core.Utils
{
    public class WebBrowserUtil
    {
        public static void OpenUrl(string url)
        {
            System.Diagnostics.Process.Start(url);
        }
    }
}
