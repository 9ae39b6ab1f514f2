/*
 * Registry and shell helpers for the desktop client. They list installed programs that have an
 * install folder, open a URL through the shell, and write the per-user WebBrowser control
 * emulation value for the running executable.
 */
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using Microsoft.Win32;
using System.Collections.Generic;
using System.Diagnostics;
using System;

namespace ZenlaVia.Core.Utils
{
    public class WebBrowserUtil
    {
        /// <summary>
        /// Value names under this key are executable file names. Their DWORD values select the
        /// rendering mode of the WebBrowser control in that program.
        /// </summary>
        const string BROWSER_EMULATION_KEY =
            @"Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION";

        /// <summary>
        /// findSoftwares
        /// </summary>
        /// <returns></returns>
        public static List<KVEntity> findSoftwares()
        {
            List<KVEntity> list = new List<KVEntity>();
            // Reads only the registry view that matches this process's bitness, so programs
            // registered only in the other view are not listed.
            using (RegistryKey uninstallNode = Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Uninstall", false))
            {
                if (uninstallNode != null)
                    foreach (string subKeyName in uninstallNode.GetSubKeyNames())
                    {
                        using (RegistryKey subKey = uninstallNode.OpenSubKey(subKeyName, false))
                        {
                            if (subKey != null)
                            {
                                // Missing values default to an empty string. Entries without an
                                // InstallLocation are skipped, while an entry with an empty
                                // DisplayName is kept.
                                string name = subKey.GetValue("DisplayName", "").ToString();
                                string location = subKey.GetValue("InstallLocation", "").ToString();
                                if (!string.IsNullOrEmpty(location))
                                {
                                    list.Add(new KVEntity(name, location));
                                }
                            }
                        }
                    }
            }
            return list;
        }

        /// <summary>
        /// OpenUrl
        /// </summary>
        /// <param name="url"></param>
        public static void OpenUrl(string url)
        {
            // Relies on Process.Start(string) using shell execution to open the URL with its
            // registered handler. Nothing is caught here, unlike the other methods in this class.
            Process.Start(url);
        }

        /// <summary>
        /// WebBrowserVersionEmulation
        /// </summary>
        public static void WebBrowserVersionEmulation()
        {
            try
            {
                //Set Browser Emulation to IE9
                var appName = Process.GetCurrentProcess().ProcessName + ".exe";

                // The key is opened writable under HKEY_CURRENT_USER, or created when absent, so
                // no administrator rights are needed.
                RegistryKey registry = Registry.CurrentUser.OpenSubKey(BROWSER_EMULATION_KEY,
                    RegistryKeyPermissionCheck.ReadWriteSubTree) ?? Registry.CurrentUser.CreateSubKey(BROWSER_EMULATION_KEY);

                if (registry != null)
                {
                    // The value name is the current process name plus ".exe", the form this key is
                    // matched against.
                    registry.SetValue(appName, 9999, RegistryValueKind.DWord);
                    registry.Close();
                }
            }
            catch (Exception ex)
            {
                // Only the stack trace is passed to LogService.LogDay, without the message.
                LogService.LogDay(ex.StackTrace);
            }
        }
    }
}
