/*
 * Drives the Navisworks export plug-in end to end against a local BdipServer process that is fed
 * from JSON files, reading and working its export dialog through private fields and methods found
 * by reflection. Platform starts the server and writes the login cache the plug-in reads. It runs
 * BdipExportPlugin.Execute on an STA thread whose timers act on the export dialog and record and
 * close every other window. All tests share one Platform through the xUnit collection fixture, so
 * records that one test writes stay in the server's files for the later ones.
 */
using Autodesk.Navisworks.Api;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using RenreVia.BimEngine.Navisworks.Config;
using RenreVia.BimEngine.Navisworks.Core.Model;
using RenreVia.BimEngine.Navisworks.Helpers;
using RenreVia.BimEngine.Navisworks.TransModel;
using RenreVia.BimEngine.Navisworks.UI;
using RenreVia.BimEngine.Navisworks.Utility;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace RenreVia.BimEngine.Navisworks.Tests
{
    /// <summary>
    /// BdipServer (the platform stand-in) with one user, a cloud model tree, a project with folders and a model, and an
    /// open Navisworks document; the plug-in is run as Navisworks runs it (NavisworksHost does the same).
    /// </summary>
    public sealed class Platform : IDisposable
    {
        /// <summary>
        /// Dir is a new folder under the temp path for each fixture; it holds the server's data
        /// files, the model file and the plug-in's local model folder, and Dispose deletes it.
        /// </summary>
        public readonly string Url, Dir = Path.Combine(Path.GetTempPath(), "navis-tests-" + Guid.NewGuid().ToString("N"));
        private readonly Process server;

        public Platform()
        {
            // Binding to port 0 lets the OS pick a free port, which is read and then released so
            // the server can take it; Url points the plug-in at that port.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            Url = "http://127.0.0.1:" + port;
            string data = Directory.CreateDirectory(Path.Combine(Dir, "data")).FullName;
            // Seed data: user 7 owns every record below. The cloud tree has folder Site (id 1,
            // nodeType 0) over model Tower (id 2, nodeType 1), and project 3 has folder 11 over
            // folder 12, which holds model 21. The tests' expected ids come from these numbers.
            File.WriteAllText(Path.Combine(data, "users.json"), "[{id:7,loginid:'li',password:'pw',lastname:'李工',hardId:'',bindNumber:2,authorizedTime:'2027-06-30',balance:5}]");
            File.WriteAllText(Path.Combine(data, "modeltree.json"), "[{id:1,nodeName:'Site',nodeType:0,parentId:0,userId:7,enable:1},{id:2,nodeName:'Tower',nodeType:1,parentId:1,userId:7,enable:1}]");
            File.WriteAllText(Path.Combine(data, "projects.json"), "[{id:3,name:'示例项目',users:[7]}]");
            File.WriteAllText(Path.Combine(data, "treemenus.json"), "[{id:11,name:'结构',projectid:'3',parentId:0},{id:12,name:'楼层',projectid:'3',parentId:11}]");
            File.WriteAllText(Path.Combine(data, "lvms.json"), "[{id:21,name:'一层',project:3,treeid:12,modelVersion:1,url:'',userid:7}]");
            // The server runs under mono with the port and the data folder as arguments, starting
            // from the test binaries' folder, where BdipServer.exe is looked up.
            server = Process.Start(new ProcessStartInfo("mono", "BdipServer.exe " + port + " \"" + data + "\"")
            { UseShellExecute = false, RedirectStandardOutput = true, WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory });
            // Blocks until the server writes its first line of output, so no test reaches the
            // plug-in before then.
            server.StandardOutput.ReadLine();
            // Creates the model file that PluginTests opens as Dir/Tower.nwd.
            File.WriteAllText(Path.Combine(Dir, "Tower.nwd"), "model");
        }

        public JArray Data(string file)
        {
            // Reads a server data file back, so tests can check what the plug-in wrote through the
            // server.
            return JArray.Parse(File.ReadAllText(Path.Combine(Dir, "data", file)));
        }

        /// <summary>
        /// The desktop app's login cache the plug-in reads: private platform (ApiKind 1) or cloud (2); null clears it.
        /// </summary>
        public void Login(string apiKind)
        {
            // Uses the same fields as the seeded user, with every server URL set to the local
            // server and LocalModelFullPath under Dir; an empty string is saved when apiKind is
            // null, and the tests expect the plug-in to treat that as not logged in.
            InstallHelper.RegistrySaveLoginInfo(apiKind == null ? "" : JsonConvert.SerializeObject(new RenreViaEntity
            {
                id = 7, lastname = "李工", loginid = "li", password = "pw", ApiKind = apiKind, BdipCode = "test",
                BdipServerUrl = Url, BdipModelServerUrl = Url + "/filebim/", BdipCloudServerUrl = Url,
                LocalModelFullPath = Path.Combine(Dir, "models")
            }));
        }

        /// <summary>
        /// Opens the models into the active document and runs the plug-in's Execute on a UI thread, as Navisworks does.
        /// script acts on the export dialog once it shows (then it is closed if still open); every other window that
        /// opens is described in the list returned and closed.
        /// </summary>
        internal List<string> Run(string apiKind, Action<FormExportSvfzip> script, params string[] models)
        {
            Login(apiKind);
            // Each run installs a new active document, so models from an earlier Run never carry
            // over; an empty models list leaves the document with no models.
            var document = new Document();
            foreach (string m in models) document.Models.Add(new Model { FileName = m, SourceFileName = m });
            Autodesk.Navisworks.Api.Application.ActiveDocument = document;
            var dialogs = new List<string>();
            Exception error = null;
            var t = new Thread(() =>
            {
                bool started = false;
                // Both timers belong to this thread's message loop, so they tick only while
                // Execute has a modal window up, and they act from inside it.
                var closer = new System.Windows.Forms.Timer { Interval = 100 };
                closer.Tick += (s, e) =>
                {
                    // Walks a copied list from the last open form back, so closing forms does not
                    // change the collection being looped over; the export dialog is left to
                    // runner.
                    foreach (Form f in System.Windows.Forms.Application.OpenForms.Cast<Form>().Reverse().ToList())
                    {
                        if (!f.Visible || f is FormExportSvfzip) continue;
                        dialogs.Add(Describe(f));
                        f.Close();
                    }
                };
                var runner = new System.Windows.Forms.Timer { Interval = 100 };
                runner.Tick += (s, e) =>
                {
                    // started keeps the script to a single run, even if another tick is already
                    // queued when Stop is called.
                    var form = System.Windows.Forms.Application.OpenForms.OfType<FormExportSvfzip>().FirstOrDefault(f => f.Visible);
                    if (form == null || started) return;
                    started = true;
                    runner.Stop();
                    // The script's exception is kept for the test thread; afterwards the dialog is
                    // closed if the script left it open, which lets Execute return.
                    try { script?.Invoke(form); }
                    catch (Exception ex) { error = ex; }
                    if (!form.IsDisposed && form.Visible) form.Close();
                };
                closer.Start();
                runner.Start();
                // Execute must return 0 in every scenario, refused ones included; a failed Assert
                // here is caught like any other exception, but an error from the script takes
                // priority.
                try { Assert.Equal(0, new BdipExportPlugin().Execute()); }
                catch (Exception ex) { error = error ?? ex; }
                closer.Stop();
                runner.Stop();
            });
            // WinForms windows need a single-threaded apartment. Join waits until Execute returns,
            // and the kept error is rethrown on the test thread so that xUnit reports it.
            t.SetApartmentState(ApartmentState.STA);
            t.Start();
            t.Join();
            if (error != null) throw error;
            return dialogs;
        }

        /// <summary>
        /// A window's title and texts (a message box's text too).
        /// </summary>
        public static string Describe(Form f)
        {
            // The result has the form TypeName|Title|message|label texts, and tests match on parts
            // of it.
            var texts = new List<string> { f.GetType().Name, f.Text };
            // When the form type has a private msgbox_text field, its text is added; other forms
            // contribute only their labels.
            FieldInfo msg = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
            if (msg != null) texts.Add((string)msg.GetValue(f));
            texts.AddRange(f.Controls.OfType<Label>().Select(x => x.Text));
            return string.Join("|", texts);
        }

        public void Dispose()
        {
            // Kill throws InvalidOperationException when the server has already exited; that case
            // is ignored so the folder is still deleted.
            try { server.Kill(); } catch (InvalidOperationException) { }
            Directory.Delete(Dir, true);
        }
    }

    /// <summary>
    /// xUnit creates one Platform for every test class in the "platform" collection, runs those
    /// tests one after another and disposes the Platform at the end.
    /// </summary>
    [CollectionDefinition("platform")]
    public class PlatformCollection : ICollectionFixture<Platform> { }

    [Collection("platform")]
    public class PluginTests
    {
        private readonly Platform p;
        private readonly string model;

        public PluginTests(Platform platform)
        {
            p = platform;
            model = Path.Combine(p.Dir, "Tower.nwd");
        }

        /// <summary>
        /// Reads a private field of the dialog by name; a misspelt name makes GetField return null,
        /// and the test then fails with NullReferenceException.
        /// </summary>
        private static T C<T>(Form form, string name)
        {
            return (T)typeof(FormExportSvfzip).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        /// <summary>
        /// Flattens the tree depth-first with two spaces per level; folders show as [Name] and
        /// models without brackets, for example "[Site]" followed by "  Tower".
        /// </summary>
        private static IEnumerable<string> Nodes(TreeNodeCollection nodes, string indent = "")
        {
            foreach (TreeNode n in nodes)
            {
                yield return indent + n.Text;
                foreach (string c in Nodes(n.Nodes, indent + "  ")) yield return c;
            }
        }


        [Fact]
        public void Start_RefusesWithoutLoginOrOpenModel()
        {
            // A run with no login and a run with no open model must each end in a message box
            // before the export dialog shows; opened staying false proves the script never ran.
            bool opened = false;
            var noLogin = p.Run(null, f => opened = true, model);
            Assert.Contains(noLogin, d => d.Contains("请先在RenreVia客户端登录"));
            var noModel = p.Run("2", f => opened = true);
            Assert.Contains(noModel, d => d.Contains("请先打开模型"));
            Assert.False(opened);
        }

        [Fact]
        public void Start_OpensTheDialogWithTheCachedUserAndTheirCloudModelTree()
        {
            string user = null, title = null;
            List<string> nodes = null;
            // With the cloud login ("2"), the dialog shows the cached lastname and the user's tree
            // built from modeltree.json by parentId, and no other window opens.
            var dialogs = p.Run("2", f =>
            {
                user = C<Label>(f, "labelUserInfo").Text;
                title = f.Text;
                nodes = Nodes(C<TreeView>(f, "treeViewTreeMenu").Nodes).ToList();
            }, model);
            Assert.Equal("李工", user);
            Assert.Equal("BDIP模型轻量化", title);
            Assert.Empty(dialogs);
            Assert.Equal(new[] { "[Site]", "  Tower" }, nodes);
        }

        [Fact]
        public void Project_ShowsProjectsAndTheirFolderTree()
        {
            List<string> projects = null, nodes = null;
            // With the private platform login ("1"), the user's projects are listed, and choosing
            // the first loads folders 11 and 12 and model 21. Only the first three lines are
            // compared, since other tests may add folders to the shared data.
            p.Run("1", f =>
            {
                var list = C<ListBox>(f, "listBoxProjectInfo");
                projects = list.Items.Cast<object>().Select(list.GetItemText).ToList();
                list.SelectedIndex = 0;
                nodes = Nodes(C<TreeView>(f, "treeViewTreeMenu").Nodes).ToList();
            }, model);
            Assert.Equal(new[] { "示例项目" }, projects);
            Assert.Equal(new[] { "[结构]", "  [楼层]", "    一层" }, nodes.Take(3));
        }

        [Fact]
        public void PickTarget_SetsTheUploadTarget()
        {
            string cloudText = null, cloudId = null, treeid = null, lvmid = null;
            // Selecting model node Tower (id 2) puts its name in textBoxTreeid and its id in
            // SelectedModelTreeNodeId.
            p.Run("2", f =>
            {
                var tree = C<TreeView>(f, "treeViewTreeMenu");
                tree.SelectedNode = tree.Nodes[0].Nodes[0];
                cloudText = C<TextBox>(f, "textBoxTreeid").Text;
                cloudId = f.SelectedModelTreeNodeId;
            }, model);
            // On the private platform the target is model 21 inside folder 12, and these ids
            // become SelectedLvmid and SelectedTreeid.
            p.Run("1", f =>
            {
                C<ListBox>(f, "listBoxProjectInfo").SelectedIndex = 0;
                var tree = C<TreeView>(f, "treeViewTreeMenu");
                tree.SelectedNode = tree.Nodes[0].Nodes[0].Nodes[0];
                treeid = f.SelectedTreeid;
                lvmid = f.SelectedLvmid;
            }, model);
            Assert.Equal("Tower", cloudText);
            Assert.Equal("2", cloudId);
            Assert.Equal("12", treeid);
            Assert.Equal("21", lvmid);
        }

        /// <summary>
        /// Right-click menu of the tree: create a root folder on the blank area, then rename it.
        /// </summary>
        private static void EditFolder(FormExportSvfzip f, TreeNode node, string item, string name)
        {
            var tree = C<TreeView>(f, "treeViewTreeMenu");
            // BuildContextMenu is private and is called directly. A null node gives the blank-area
            // menu, used here for root creation, and a real node gives the folder menu. The menu
            // item is then clicked by its text, and the name typed into the edit box is submitted.
            typeof(FormExportSvfzip).GetMethod("BuildContextMenu", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(f, new object[] { tree, new System.Drawing.Point(1, 1), node });
            var menu = C<ContextMenuStrip>(f, "contextMenuStrip1");
            menu.Items.Cast<ToolStripItem>().First(x => x.Text == item).PerformClick();
            menu.Close();
            C<TextBox>(f, "textBoxTreeNodeName").Text = name;
            C<Button>(f, "buttonSubmitTreeNodeModify").PerformClick();
        }

        [Fact]
        public void Folders_CreateAndRename()
        {
            List<string> nodes = null;
            p.Run("2", f =>
            {
                var tree = C<TreeView>(f, "treeViewTreeMenu");
                // Creates root folder Civil and then renames it; the server record must end with
                // the new name, parentId 0 and the cached user's id 7.
                EditFolder(f, null, "创建根目录", "Civil");
                EditFolder(f, tree.Nodes.Cast<TreeNode>().First(n => n.Text == "[Civil]"), "编辑目录", "Civil B");
                nodes = Nodes(tree.Nodes).ToList();
            }, model);
            Assert.Contains("[Civil B]", nodes);
            Assert.Contains(p.Data("modeltree.json"), n => (string)n["nodeName"] == "Civil B" && (int)n["parentId"] == 0 && (int)n["userId"] == 7);

            p.Run("1", f =>
            {
                C<ListBox>(f, "listBoxProjectInfo").SelectedIndex = 0;
                var tree = C<TreeView>(f, "treeViewTreeMenu");
                // Adds a subfolder under the first root folder, which is 11 in the seed data, so
                // the new record gets parentId 11.
                EditFolder(f, tree.Nodes[0], "创建子目录", "基础");
                nodes = Nodes(tree.Nodes).ToList();
            }, model);
            Assert.Contains("  [基础]", nodes);
            Assert.Contains(p.Data("treemenus.json"), n => (string)n["name"] == "基础" && (int)n["parentId"] == 11);
        }

        [Fact]
        public void Convert_StopsAtTheRefusedLicence()
        {
            // Selecting a node and clicking OK reaches the licence check, which the licence
            // library here always refuses. The licence form is shown, and neither a task on the
            // server nor the local model folder under Dir is created.
            var dialogs = p.Run("2", f =>
            {
                var tree = C<TreeView>(f, "treeViewTreeMenu");
                tree.SelectedNode = tree.Nodes[0];
                C<Button>(f, "btnOK").PerformClick();
            }, model);
            Assert.Contains(dialogs, d => d.StartsWith("LicenseForm") && d.Contains("本机未激活"));
            Assert.False(File.Exists(Path.Combine(p.Dir, "data", "tasks.json")));
            Assert.False(Directory.Exists(Path.Combine(p.Dir, "models")));
        }

        [Fact]
        public void Settings_ShowAndHide()
        {
            var seen = new List<string>();
            p.Run("2", f =>
            {
                // The settings button toggles the options panel, and its caption changes with each
                // click.
                var button = C<Button>(f, "buttonSetting");
                button.PerformClick();
                seen.Add(C<Label>(f, "labelOptions").Visible + " " + button.Text);
                button.PerformClick();
                seen.Add(C<Label>(f, "labelOptions").Visible + " " + button.Text);
            }, model);
            Assert.Equal(new[] { "True 隐藏转换参数设置", "False 更改转换参数设置" }, seen);
        }

        [Fact]
        public void VisualStyle_SavedStyleIsChosenAndSetsTexture()
        {
            // Saves the Textured style in the app config before the run, and clears it afterwards
            // so that other tests start with no saved style.
            var config = AppConfigManager.Load();
            config.Local.VisualStyle = "Textured";
            AppConfigManager.Save(config);
            string style = null;
            bool excludeTexture = true;
            p.Run("2", f =>
            {
                style = C<ComboBox>(f, "cbVisualStyle").SelectedItem.ToString();
                // The saved Textured style must be selected in the combo box and must leave
                // ExcludeTexture unselected in the dialog's _Features list.
                excludeTexture = C<List<Core.Cs.FeatureInfo>>(f, "_Features").First(x => x.Type == Obmevan.ForgeEngine.Common.Formats.Svf.Navisworks.FeatureType.ExcludeTexture).Selected;
            }, model);
            config.Local.VisualStyle = null;
            AppConfigManager.Save(config);
            Assert.Equal("纹理", style);
            Assert.False(excludeTexture);
        }

        [Fact]
        public void Dialogs_LicenceAuthorisedTimeAndAbout()
        {
            // Windows are recorded in the order they open, so the three entries are the licence,
            // authorised-time and about windows, in the order they were clicked; the
            // authorised-time text joins the user's lastname with authorizedTime from users.json.
            var dialogs = p.Run("2", f =>
            {
                C<Button>(f, "btnLicense").PerformClick();
                C<Button>(f, "btn_authorizedTime").PerformClick();
                C<Button>(f, "buttonAboutUs").PerformClick();
            }, model);
            Assert.Equal(3, dialogs.Count);
            Assert.StartsWith("LicenseForm|正版授权|", dialogs[0]);
            Assert.Contains("本机未激活", dialogs[0]);
            Assert.Contains("【李工】可轻量化转换至【2027-06-30】", dialogs[1]);
            Assert.Contains("版本 1.0.0", dialogs[2]);
        }

        [Fact]
        public void Cancel_ClosesTheDialog()
        {
            DialogResult result = DialogResult.None;
            bool visible = true;
            p.Run("2", f =>
            {
                // Cancel must set DialogResult.Cancel and hide the dialog, which leaves runner
                // nothing to close.
                C<Button>(f, "btnCancel").PerformClick();
                result = f.DialogResult;
                visible = f.Visible;
            }, model);
            Assert.Equal(DialogResult.Cancel, result);
            Assert.False(visible);
        }

        [Fact]
        public void ClientNo_NewNumberIsEncryptedOnce()
        {
            // The real cache file under the shared program data folder is backed up before the
            // test and written back afterwards.
            string file = Path.Combine(ZenlaVia.Core.Log.DriverUtil.PragramData_RenreVia, "Cache", "ClientNo.cache");
            string saved = File.Exists(file) ? File.ReadAllText(file) : null;
            FieldInfo field = typeof(AppHelper).GetField("clientNo", BindingFlags.NonPublic | BindingFlags.Static);
            try
            {
                File.Delete(file);
                // Clearing the static clientNo field makes ClientNo look again, and with the file
                // deleted the first read makes a new number. The second read, after another clear,
                // must return the same string, so it comes from the cache rather than from a new
                // encryption.
                field.SetValue(null, null);
                string first = AppHelper.ClientNo;
                field.SetValue(null, null);
                // one RSA block of the 1024-bit key: the machine number encrypted once
                Assert.Equal(128, Convert.FromBase64String(first).Length);
                Assert.Equal(first, AppHelper.ClientNo);
            }
            finally
            {
                // If no cache existed before, the one this test wrote is left in place; the field
                // is cleared either way, so later reads start fresh.
                if (saved != null) File.WriteAllText(file, saved);
                field.SetValue(null, null);
            }
        }
    }
}
