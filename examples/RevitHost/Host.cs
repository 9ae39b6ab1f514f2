using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;

namespace RevitHost
{
    /// <summary>
    /// Revit's part: loads the add-in named in a .addin manifest, starts it (its ribbon), and runs a ribbon button's
    /// command with the command data Revit would hand in.
    /// </summary>
    public class Host
    {
        public UIControlledApplication Ribbon { get; } = new UIControlledApplication();

        public IExternalApplication Application { get; }

        public Host(string addinFile)
        {
            XElement addIn = XDocument.Load(addinFile).Root.Elements("AddIn").First(x => (string)x.Attribute("Type") == "Application");
            Assembly assembly = Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(addinFile)), (string)addIn.Element("Assembly")));
            Application = (IExternalApplication)Activator.CreateInstance(assembly.GetType((string)addIn.Element("FullClassName"), true));
            Result started = Application.OnStartup(Ribbon);
            if (started != Result.Succeeded) throw new InvalidOperationException("OnStartup: " + started);
        }

        public IEnumerable<PushButton> Buttons =>
            Ribbon.Tabs.Values.SelectMany(x => x).SelectMany(x => x.Items).OfType<PushButton>();

        /// <summary>
        /// The command data of an open document with an active view and a selection.
        /// </summary>
        public static ExternalCommandData CommandData(string documentPath, params int[] selectedIds)
        {
            var uiDocument = new UIDocument
            {
                Document = new Document { Title = Path.GetFileName(documentPath), PathName = documentPath },
                ActiveView = new Autodesk.Revit.DB.View { Id = new ElementId(1), Name = "{3D}" },
            };
            uiDocument.Selection.ElementIds = selectedIds.Select(x => new ElementId(x)).ToList();
            return new ExternalCommandData { Application = new UIApplication { ActiveUIDocument = uiDocument } };
        }

        /// <summary>
        /// Clicks a ribbon button: creates its command class and calls Execute as Revit does.
        /// </summary>
        public Result Click(string buttonName, ExternalCommandData data, out string message)
        {
            PushButton button = Buttons.First(x => x.Name == buttonName);
            Type type = Assembly.LoadFrom(button.Data.AssemblyName).GetType(button.Data.ClassName, true);
            var command = (IExternalCommand)Activator.CreateInstance(type);
            message = "";
            return command.Execute(data, ref message, new ElementSet());
        }

        /// <summary>
        /// Hands every dialog that opens (forms and message boxes, modal ones too) once to onDialog, which may work
        /// it and close it. Dispose to stop watching.
        /// </summary>
        public static IDisposable WatchDialogs(Action<Form> onDialog, int intervalMs = 300)
        {
            var seen = new HashSet<Form>();
            var timer = new Timer { Interval = intervalMs };
            timer.Tick += (s, e) =>
            {
                foreach (Form form in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
                {
                    if (form.Visible && seen.Add(form)) onDialog(form);
                }
            };
            timer.Start();
            return timer;
        }

        /// <summary>
        /// A dialog's title and the texts it shows (a message box's message too).
        /// </summary>
        public static string Describe(Form form)
        {
            var texts = new List<string> { form.Text };
            var message = form.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic)?.GetValue(form) as string;
            if (message != null) texts.Add(message);
            AddTexts(form, texts);
            return string.Join(" | ", texts.Where(x => !string.IsNullOrEmpty(x)));
        }

        private static void AddTexts(Control parent, List<string> texts)
        {
            foreach (Control c in parent.Controls)
            {
                if (c is ListBox list) texts.AddRange(list.Items.Cast<object>().Select(list.GetItemText));
                else if (c is TreeView tree) texts.AddRange(Nodes(tree.Nodes).Select(x => x.Text));
                else texts.Add(c.Text);
                AddTexts(c, texts);
            }
        }

        public static IEnumerable<TreeNode> Nodes(TreeNodeCollection nodes) =>
            nodes.Cast<TreeNode>().SelectMany(x => new[] { x }.Concat(Nodes(x.Nodes)));
    }
}
