/*
 * Holds process-wide references to the main window and a web window, creating the web window on
 * first read. It closes both before shutting the application down.
 */
using RenreVia.UI.Win;
using System;
using System.Windows;

namespace RenreVia.Utils
{
    public class WindowCacheHelper
    {
        public static MainWindow MainWindowInstance
        {
            get; set;
        }
        public static WebWindow webWindowInstance;
        public static WebWindow WebWindowInstance
        {
            get
            {
                if (webWindowInstance == null)
                {
                    webWindowInstance = new WebWindow();
                }
                return webWindowInstance;
            }
            set
            {
                webWindowInstance = value;
            }
        }

        public static void CloseAllWindow()
        {
            try
            {
                if (MainWindowInstance != null)
                {
                    MainWindowInstance.Close();
                }
                // Reads the field, not the property, so shutting down does not create a web window
                // that was never opened.
                if (webWindowInstance != null)
                {
                    webWindowInstance.Close();
                }
            }
            catch (Exception e)
            {
                string msg = e.Message;
            }

            // Runs even when a Close call threw, because the catch above swallows the error.
            Application.Current.Shutdown();
        }
    }
}
