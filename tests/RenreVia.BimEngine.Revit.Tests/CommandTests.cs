/*
 * Runs the add-in's ribbon commands end to end against a BdipServer process seeded with JSON data,
 * and checks the dialogs they show, the pages they open and the records the server writes. One
 * Platform is shared by every CommandTests instance through the xUnit collection fixture. Its
 * constructor picks a free port, writes the data files, starts the server and puts a script named
 * xdg-open first on PATH that appends each argument to opened.txt. Each test writes or clears the
 * login cache, then calls Click, which runs the command on an STA thread and passes each dialog to
 * a callback; Opened reads back the recorded pages.
 */
using Autodesk.Revit.UI;
using RenreVia.BimEngine.Revit.Core.Model;
using RenreVia.BimEngine.Revit.Helpers;
using RevitHost;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace RenreVia.BimEngine.Revit.Tests
{
    /// <summary>
    /// BdipServer (the platform stand-in) with one user, project, folder and model, a stand-in xdg-open that records
    /// the pages asked for, and the add-in started from its manifest as Revit does (RevitHost).
    /// </summary>
    public sealed class Platform : IDisposable
    {
        /// <summary>
        /// Dir gets a new GUID name so separate runs never share data or the opened.txt log; Url is
        /// assigned in the constructor once the port is known.
        /// </summary>
        public readonly string Url, Dir = Path.Combine(Path.GetTempPath(), "revit-tests-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// The add-in is loaded from the .addin manifest in the test output folder, the same way
        /// Revit finds it.
        /// </summary>
        public readonly Host Host = new Host(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RenreVia.BimEngine.Revit.addin"));
        private readonly Process server;

        public Platform()
        {
            // Binding port 0 makes the OS choose a free port; the listener is stopped at once so
            // the server process can bind that port itself.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            Url = "http://127.0.0.1:" + port;
            string data = Directory.CreateDirectory(Path.Combine(Dir, "data")).FullName;
            // The seeded records point at each other: the user belongs to project 1, folder 3 sits
            // in project 1, and model 5 sits in folder 3. The takeoff test later sees this chain
            // as the path "project | folder | model".
            File.WriteAllText(Path.Combine(data, "users.json"), "[{id:1,loginid:'zhang',password:'pw',lastname:'张工',telephone:'13800000000',bindNumber:1,authorizedTime:'2027-12-31',balance:0}]");
            File.WriteAllText(Path.Combine(data, "projects.json"), "[{id:1,name:'示例项目',users:[1]}]");
            File.WriteAllText(Path.Combine(data, "treemenus.json"), "[{id:3,name:'结构',projectid:1,parentId:0}]");
            File.WriteAllText(Path.Combine(data, "lvms.json"), "[{id:5,name:'主楼',project:'1',treeid:'3',modelVersion:1,url:'m5/a.svf'}]");
            // This entry is the cloud folder that the Bdip export dialog lists as its first tree
            // node.
            File.WriteAllText(Path.Combine(data, "modeltree.json"), "[{id:7,nodeName:'云目录',nodeType:0,parentId:0,userId:1,enable:1}]");
            server = Process.Start(new ProcessStartInfo("mono", "BdipServer.exe " + port + " \"" + data + "\"")
            { UseShellExecute = false, RedirectStandardOutput = true, WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory });
            // Blocks until the server writes its first line of output, so no test sends a request
            // before the server has printed anything.
            server.StandardOutput.ReadLine();

            string bin = Directory.CreateDirectory(Path.Combine(Dir, "bin")).FullName;
            // The script appends its first argument to opened.txt, so commands that open a browser
            // can be checked without a browser.
            File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh\necho \"$1\" >> \"" + Path.Combine(Dir, "opened.txt") + "\"\n");
            Process.Start("chmod", "+x \"" + Path.Combine(bin, "xdg-open") + "\"").WaitForExit();
            // Putting bin first on PATH makes this script take precedence over any system xdg-open
            // for the rest of the test process; PATH is never restored.
            Environment.SetEnvironmentVariable("PATH", bin + ":" + Environment.GetEnvironmentVariable("PATH"));
        }

        public string[] Opened()
        {
            string f = Path.Combine(Dir, "opened.txt");
            // The command may start xdg-open without waiting for it, so the pause gives the script
            // time to write before the file is read.
            Thread.Sleep(300);
            return File.Exists(f) ? File.ReadAllLines(f) : new string[0];
        }

        /// <summary>
        /// The desktop app's login cache the add-in reads: private platform (ApiKind 1) or cloud (2).
        /// </summary>
        public void Login(string apiKind, string password = "pw")
        {
            // All server URLs point at the local server. The model path is set inside Dir, which
            // the Bdip test checks to confirm that nothing was exported. The password parameter
            // lets a test make the server refuse the login.
            InstallHelper.RegistrySaveLoginInfo(JsonConvert.SerializeObject(new RenreViaEntity
            {
                id = 1, lastname = "张工", loginid = "zhang", password = password, ApiKind = apiKind, BdipCode = "test",
                BdipServerUrl = Url, BdipModelServerUrl = Url + "/filebim/", BdipCloudServerUrl = Url, BdipBbsServerUrl = Url + "/bbs",
                LocalModelFullPath = Path.Combine(Dir, "models")
            }));
        }

        /// <summary>
        /// Clicks a ribbon button on a UI thread; every dialog that opens goes to work (default: none), which calls
        /// done when finished: the dialog is then described in the list returned, and closed.
        /// </summary>
        public List<string> Click(string button, Action<Form, Action> work = null)
        {
            // dialogs and error are written on the STA thread and read only after Join, so they
            // need no locking.
            var dialogs = new List<string>();
            Exception error = null;
            var t = new Thread(() =>
            {
                try
                {
                    using (Host.WatchDialogs(f =>
                    {
                        // The dialog is described before it is closed, so the text reflects its
                        // final state, including labels set by work.
                        Action done = () => { dialogs.Add(Host.Describe(f)); f.Close(); };
                        if (work == null) done();
                        else work(f, done);
                    }))
                    {
                        // A failed assertion here is an exception on the worker thread; the catch
                        // below keeps it, so it can fail the test from the calling thread.
                        Assert.Equal(Result.Succeeded, Host.Click(button, Host.CommandData("/tmp/示例项目.rvt", 11, 12), out _));
                    }
                }
                catch (Exception e) { error = e; }
            });
            // WinForms dialogs need a single-threaded apartment thread with a message loop.
            t.SetApartmentState(ApartmentState.STA);
            t.Start();
            t.Join();
            // Rethrowing on the test thread makes assertion failures inside the thread fail the
            // test.
            if (error != null) throw error;
            return dialogs;
        }

        public void Dispose()
        {
            // Kill throws InvalidOperationException when the server has already exited; that case
            // is ignored so Dir is still deleted.
            try { server.Kill(); } catch (InvalidOperationException) { }
            Directory.Delete(Dir, true);
        }
    }

    /// <summary>
    /// A collection fixture gives all CommandTests one Platform, and xUnit runs the tests of one
    /// collection one after another. The shared opened.txt and login cache depend on this.
    /// </summary>
    [CollectionDefinition("platform")]
    public class PlatformCollection : ICollectionFixture<Platform> { }

    [Collection("platform")]
    public class CommandTests
    {
        private readonly Platform p;

        public CommandTests(Platform platform)
        {
            p = platform;
            // File.Delete does not throw when the file is missing, so each test starts with no
            // recorded pages.
            File.Delete(Path.Combine(p.Dir, "opened.txt"));
        }

        [Fact]
        public void Ribbon_HoldsTheTenCommands()
        {
            var buttons = p.Host.Buttons.ToList();
            // Exactly ten buttons. GetType with true throws when a class is missing, so every
            // button must name a loadable IExternalCommand.
            Assert.Equal(10, buttons.Count);
            Assert.All(buttons, b => Assert.True(typeof(IExternalCommand).IsAssignableFrom(
                System.Reflection.Assembly.LoadFrom(b.Data.AssemblyName).GetType(b.Data.ClassName, true))));
        }

        [Theory]
        [InlineData("HomeCommand", "http://www.vendor.example/")]
        [InlineData("VideoCommand", "http://static.cloud.modelhub.example/helpVideo/")]
        [InlineData("UpdateCommand", "https://bdip.example/download")]
        [InlineData("BbsCommand", "/bbs")]
        public void Pages_OpenTheirUrl(string button, string url)
        {
            p.Login("1");
            Assert.Empty(p.Click(button));
            string opened = Assert.Single(p.Opened());
            // A URL starting with "/" is relative to the server; for example, "/bbs" is expected
            // as Url + "/bbs", the BBS URL written by Login.
            Assert.Equal(url.StartsWith("/") ? p.Url + url : url, opened);
        }

        [Fact]
        public void Platform_OpensTheLoggedInPage()
        {
            p.Login("1");
            Assert.Empty(p.Click("PlatformCommand"));
            // With ApiKind 1, the credentials from the cache are passed in the query string of the
            // platform login page.
            Assert.Equal(p.Url + "/login/VerifyLogin.jsp?loginid=zhang&userpassword=pw&logintype=1", Assert.Single(p.Opened()));
        }

        [Fact]
        public void Platform_LoginRefused_ShowsTheMessage()
        {
            p.Login("1", "wrong");
            // A refused login shows exactly one dialog containing the server's message and opens
            // no page.
            Assert.Contains("登录失败：用户名或密码错误", Assert.Single(p.Click("PlatformCommand")));
            Assert.Empty(p.Opened());
        }

        [Fact]
        public void Platform_NothingCached_LogsInThroughTheLoginForm()
        {
            // With an empty login cache, the command shows the login form instead of opening a
            // page directly.
            InstallHelper.RegistrySaveLoginInfo("");
            var dialogs = p.Click("PlatformCommand", (f, done) =>
            {
                // The text boxes of the form's first container are taken in order: server URL,
                // login id, password.
                var boxes = f.Controls[0].Controls.OfType<TextBox>().ToList();
                boxes[0].Text = p.Url;
                boxes[1].Text = "zhang";
                boxes[2].Text = "pw";
                // BeginInvoke queues the click on the form's message loop, so it runs after this
                // callback returns and the form is live.
                f.BeginInvoke(new Action(() => { Find<Button>(f, "登录").PerformClick(); done(); }));
            });
            Assert.StartsWith("登录", Assert.Single(dialogs));
            // The page opened after logging in through the form is the cloud login URL, not the
            // private platform's VerifyLogin page.
            Assert.Equal(p.Url + "/user/login?identifier=zhang&credential=pw", Assert.Single(p.Opened()));
        }

        [Fact]
        public void Qq_WithoutQq_ShowsTheMessage()
        {
            p.Login("2");
            // With ApiKind 2 and no QQ running, the command shows a single message dialog.
            Assert.Contains("请先安装并启动QQ", Assert.Single(p.Click("QqCommand")));
        }

        [Fact]
        public void About_ShowsTheVersion()
        {
            Assert.Contains("版本 1.0.0", Assert.Single(p.Click("AboutCommand")));
        }

        [Fact]
        public void License_ShowsNotActivated_AndSendsTheRequest()
        {
            p.Login("2");
            var result = new List<string>();
            // Find returns null when no label has the expected text, so result then holds null and
            // the Equal below fails.
            string dialog = Assert.Single(p.Click("LicenseCommand", (f, done) => f.BeginInvoke(new Action(() =>
            {
                Find<TextBox>(f).Text = "示例建筑公司";
                Find<Button>(f, "申请许可证").PerformClick();
                result.Add(Find<Label>(f, "申请已提交")?.Text);
                done();
            }))));
            Assert.StartsWith("证书", dialog);
            Assert.Contains("未激活", dialog);
            Assert.Equal("申请已提交", result.Single());
            // The server appends the licence request to records.json; the company name entered
            // proves the request was sent.
            Assert.Contains("示例建筑公司", File.ReadAllText(Path.Combine(p.Dir, "data", "records.json")));
        }

        [Fact]
        public void Registration_BindsThisMachineBySms()
        {
            InstallHelper.RegistrySaveLoginInfo("");
            var result = new List<string>();
            p.Click("PlatformCommand", (f, done) =>
            {
                // Two dialogs appear in turn: first the login form, where only the URL is filled
                // before switching to SMS binding, then the binding form.
                if (f.Text == "登录")
                {
                    f.Controls[0].Controls.OfType<TextBox>().First().Text = p.Url;
                    f.BeginInvoke(new Action(() => { Find<Button>(f, "短信验证绑定").PerformClick(); done(); }));
                    return;
                }
                f.BeginInvoke(new Action(() =>
                {
                    var boxes = f.Controls[0].Controls.OfType<TextBox>().ToList();
                    boxes[0].Text = "13800000000";
                    Find<Button>(f, "发送验证码").PerformClick();
                    // The form never shows the verification code, so it is read from the last
                    // "sms" record the server wrote.
                    var sms = Newtonsoft.Json.Linq.JArray.Parse(File.ReadAllText(Path.Combine(p.Dir, "data", "records.json"))).Last(x => (string)x["kind"] == "sms");
                    boxes[1].Text = (string)sms["code"];
                    Find<Button>(f, "绑定本机").PerformClick();
                    // The last label of the binding form holds the outcome text.
                    result.Add(f.Controls[0].Controls.OfType<Label>().Last().Text);
                    done();
                }));
            });
            Assert.Equal("已绑定本机，授权期限：2027-12-31", result.Single());
            // Binding the machine opens no page.
            Assert.Empty(p.Opened());
        }

        [Fact]
        public void Suanliang_UploadsTheTakeoffOfAProjectDatabase_ThenCleansIt()
        {
            p.Login("1");
            string db = Path.Combine(p.Dir, "tj.db");
            using (var conn = new System.Data.SQLite.SQLiteConnection("Data Source=" + db))
            {
                conn.Open();
                // sample-project.sql builds the project database file that the command's text box
                // points to.
                using (var cmd = new System.Data.SQLite.SQLiteCommand(File.ReadAllText("sample-project.sql"), conn)) cmd.ExecuteNonQuery();
            }
            // 5 is the model id from lvms.json; the server stores takeoff files for that model
            // under this folder.
            string calculation = Path.Combine(p.Dir, "data", "files", "calculation", "5");
            var status = new List<string>();
            string dialog = Assert.Single(p.Click("SuanliangCommand", (f, done) => f.BeginInvoke(new Action(() =>
            {
                Find<ListBox>(f).SelectedIndex = 0;
                var tree = Find<TreeView>(f);
                // The model node is searched by name across the tree's nodes, not only its roots.
                tree.SelectedNode = Host.Nodes(tree.Nodes).First(n => n.Text == "主楼");
                Find<TextBox>(f).Text = db;
                Find<Button>(f, "导出算量明细并上传").PerformClick();
                status.Add(Find<Label>(f, "已上传并同步：主楼")?.Text);
                // The upload must leave exactly one file in subfolder 1.
                string xls = Directory.GetFiles(Path.Combine(calculation, "1")).Single();
                // NPOI's HSSF reader opens it as an .xls workbook, and the workbook must contain
                // at least one sheet.
                status.Add(new NPOI.HSSF.UserModel.HSSFWorkbook(File.OpenRead(xls)).NumberOfSheets + " sheets");
                Find<Button>(f, "清除算量").PerformClick();
                status.Add(Find<Label>(f, "已清除算量：主楼")?.Text);
                done();
            }))));
            Assert.Contains("示例项目 | 结构 | 主楼", dialog);
            Assert.Equal("已上传并同步：主楼", status[0]);
            Assert.NotEqual("0 sheets", status[1]);
            Assert.Equal("已清除算量：主楼", status[2]);
            // Clearing the takeoff removes the model's entire calculation folder, not only its
            // files.
            Assert.False(Directory.Exists(calculation));
        }

        [Fact]
        public void Bdip_ExportStopsAtTheRefusedLicence()
        {
            p.Login("2");
            var dialogs = p.Click("BdipCommand", (f, done) =>
            {
                // Any dialog other than the export form is closed untouched; the assertions expect
                // the licence dialog first.
                if (!(f is RenreVia.BimEngine.Revit.UI.FormExportSvfzip)) { done(); return; }
                f.BeginInvoke(new Action(() =>
                {
                    var tree = Find<TreeView>(f);
                    tree.SelectedNode = tree.Nodes[0];
                    Find<Button>(f, "轻量化并上传").PerformClick();
                    done();
                }));
            });
            Assert.Equal(2, dialogs.Count);
            Assert.StartsWith("证书", dialogs[0]);
            Assert.Contains("未激活", dialogs[0]);
            Assert.Contains("云目录", dialogs[1]);
            // No models folder under the cached LocalModelFullPath shows that the export stopped
            // before writing anything locally.
            Assert.False(Directory.Exists(Path.Combine(p.Dir, "models")));
        }

        /// <summary>
        /// Depth-first search: each control is tested before its descendants, and the first control
        /// of type T whose Text matches (or any text when text is null) is returned. The result is
        /// null when none matches.
        /// </summary>
        private static T Find<T>(Control parent, string text = null) where T : Control =>
            parent.Controls.Cast<Control>().SelectMany(c => new[] { c as T }.Concat(new[] { Find<T>(c, text) }))
                .FirstOrDefault(c => c != null && (text == null || c.Text == text));
    }
}
