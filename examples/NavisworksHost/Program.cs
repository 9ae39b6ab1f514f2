// Navisworks's part for the RenreVia plug-in: open the model files given on the command line as the active document,
// find the plug-in's Add-ins entry (an AddInPlugin with its Plugin attribute) and run it, as picking it from
// Navisworks's Add-ins tab does. The login the plug-in reads is the one the RenreVia desktop client caches.
//
//   NavisworksHost <model file>... [--close-after <seconds>]
//
// --close-after: for a run without a user, prints the windows the plug-in shows and closes them after that time.
using Autodesk.Navisworks.Api;
using Autodesk.Navisworks.Api.Plugins;
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace NavisworksHost
{
    static class Program
    {
        [STAThread]
        static int Main(string[] args)
        {
            int closeAfter = 0;
            int i = Array.IndexOf(args, "--close-after");
            if (i >= 0 && i + 1 < args.Length)
            {
                closeAfter = int.Parse(args[i + 1]);
                args = args.Take(i).Concat(args.Skip(i + 2)).ToArray();
            }

            Document document = new Document();
            foreach (string file in args)
            {
                document.Models.Add(new Model { FileName = file, SourceFileName = file });
            }
            Autodesk.Navisworks.Api.Application.ActiveDocument = document;
            Console.WriteLine("document: " + document.Models.Count + " model(s)");

            Assembly plugin = typeof(RenreVia.BimEngine.Navisworks.TransModel.BdipExportPlugin).Assembly;
            Type entry = plugin.GetTypes().First(t => typeof(AddInPlugin).IsAssignableFrom(t) && t.GetCustomAttribute<PluginAttribute>() != null);
            PluginAttribute attribute = entry.GetCustomAttribute<PluginAttribute>();
            Console.WriteLine("plug-in: " + attribute.Name + "." + attribute.DeveloperId + " \"" + attribute.DisplayName + "\"");

            if (closeAfter > 0)
            {
                Timer timer = new Timer { Interval = closeAfter * 1000 };
                timer.Tick += (s, e) =>
                {
                    Form top = System.Windows.Forms.Application.OpenForms.Cast<Form>().LastOrDefault();
                    if (top == null) return;
                    Console.WriteLine("window: " + top.Text + " " + top.ClientSize);
                    foreach (TreeView tree in Controls(top).OfType<TreeView>())
                        foreach (TreeNode node in tree.Nodes) Print(node, "  ");
                    foreach (ListBox list in Controls(top).OfType<ListBox>().Where(x => x.Visible))
                        foreach (object item in list.Items) Console.WriteLine("  item: " + list.GetItemText(item));
                    top.Close();
                };
                timer.Start();
            }

            int result = ((AddInPlugin)Activator.CreateInstance(entry)).Execute();
            Console.WriteLine("Execute returned " + result);
            return result;
        }

        static System.Collections.Generic.IEnumerable<Control> Controls(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control d in Controls(c)) yield return d;
            }
        }

        static void Print(TreeNode node, string indent)
        {
            Console.WriteLine(indent + "node: " + node.Text);
            foreach (TreeNode child in node.Nodes) Print(child, indent + "  ");
        }
    }
}
