/*
 * Hosts the loader window and, when it closes, calls ExitApplication on its installPanel control.
 */
using System;
using System.Windows;

namespace RenreViaLoader
{
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
        }

        private void Window_Closed(object sender, EventArgs e)
        {
            installPanel.ExitApplication();
        }
    }
}
