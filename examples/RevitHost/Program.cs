using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace RevitHost
{
    /// <summary>
    /// Does Revit's part for the RenreVia add-in:
    ///   mono RevitHost.exe [--document path.rvt] [--close-after ms] Button...
    /// starts the add-in from RenreVia.BimEngine.Revit.addin, prints its ribbon, then clicks each named button
    /// (HomeCommand, AboutCommand, ...). Each dialog the command opens is printed and closed after --close-after ms.
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            string document = "/tmp/示例项目.rvt";
            int closeAfter = 1500;
            var buttons = args.ToList();
            for (int i = 0; i < buttons.Count - 1; i++)
            {
                if (buttons[i] == "--document") { document = buttons[i + 1]; buttons.RemoveRange(i--, 2); }
                else if (buttons[i] == "--close-after") { closeAfter = int.Parse(buttons[i + 1]); buttons.RemoveRange(i--, 2); }
            }

            var host = new Host(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RenreVia.BimEngine.Revit.addin"));
            foreach (var tab in host.Ribbon.Tabs)
                foreach (var panel in tab.Value)
                    Console.WriteLine(tab.Key + " / " + panel.Name + ": " + string.Join(", ", panel.Items.Select(x => x.Name + "(" + x.ItemText + ")")));

            int failed = 0;
            foreach (string button in buttons)
            {
                Console.WriteLine("> " + button);
                using (Host.WatchDialogs(form =>
                {
                    var timer = new Timer { Interval = closeAfter };
                    timer.Tick += (s, e) => { timer.Dispose(); Console.WriteLine("  [dialog] " + Host.Describe(form)); form.Close(); };
                    timer.Start();
                }))
                {
                    var result = host.Click(button, Host.CommandData(document), out string message);
                    Console.WriteLine("  " + button + " -> " + result + (message == "" ? "" : " " + message));
                    if (result != Autodesk.Revit.UI.Result.Succeeded) failed++;
                }
            }
            return failed;
        }
    }
}
