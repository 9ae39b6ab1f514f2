// Stand-in for the platform server: the private BDIP server and the cloud server that RenreVia's clients call
// (006 ZenlaVia.Core Api/BdipApi + CloudBdipApi and its services, 007/008 BdipApi(TornetixApi) + CloudBdipApi).
// Not the real server: it answers only the routes those clients call, computed from state kept as plain JSON
// files in its data folder. Refusals come back as HTTP 200 with a non-"200" code, as the clients read them.
//
// Start: mono BdipServer.exe <port> <dataFolder> [--seed-user loginid:password]   (listens on 127.0.0.1:<port>)
// Data folder (created when missing; every file is optional, [] when absent):
//   users.json      [{id, loginid, password, lastname, bdipCode, telephone, clientToken, hardId:"no1,no2", bindNumber,
//                     authorizedTime:"yyyy-MM-dd", balance}]
//   projects.json   [{id, name, users:[userid,...]}]
//   treemenus.json  private folders [{id, name, projectid, parentId, cost, userId}]
//   lvms.json       private models [{id, name, project, treeid, modelVersion, url:"<dir>/<3d file>", tdurl, userid, username}]
//   modeltree.json  cloud nodes [{id, nodeName, nodeType (0 folder, 1 model), parentId, userId, userName, modelName,
//                     file3dUrl:"<dir>/<3d file>", file2dUrl, modelVersion, enable, sharedTo:[userid,...]}]
//   trans.json      cloud sources to convert [{id, projectId, modelName, userid, physicalAddress (file in files/trans/),
//                     guid, dirId, transState}]
//   config/Index.conf, config/<code>.conf (configuration JSON), update/<code>/<ver1>/index.list (update index JSON),
//   version.json (the version file, served as is),
//   files/          served at any URL path holding a "files" segment, with Range: model files in files/models/<dir>/,
//                   conversion sources in files/trans/, update zips (relative index.list Urls point here).
// Written by the server: tasks.json (upload tasks), blocks/<taskid>/<index>, records.json (download records, licence
// requests, sms codes), files/models/m<lvmid>|t<treeid>/ (merged uploads), files/calculation/.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace BdipServer
{
    class Program
    {
        static string Data, BaseUrl;
        static Dictionary<string, string> P;
        static Dictionary<string, byte[]> Files;

        static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: BdipServer <port> <dataFolder> [--seed-user loginid:password]");
                return 1;
            }
            Data = Path.GetFullPath(args[1]);
            foreach (var d in new[] { "config", "update", "files", "blocks" })
                Directory.CreateDirectory(Path.Combine(Data, d));
            for (int i = 2; i + 1 < args.Length; i++)
                if (args[i] == "--seed-user") SeedUser(args[++i]);
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + args[0] + "/");
            listener.Start();
            Console.WriteLine("BdipServer on http://127.0.0.1:" + args[0] + "/ data " + Data);
            while (true)
            {
                var ctx = listener.GetContext();
                try { Handle(ctx); }
                catch (Exception e)
                {
                    Console.Error.WriteLine(e);
                    try { Reply(ctx, Result("500", e.Message, null)); } catch { }
                }
            }
        }

        static void SeedUser(string arg)
        {
            string[] a = arg.Split(new[] { ':' }, 2);
            var users = Load("users.json");
            var u = users.OfType<JObject>().FirstOrDefault(o => (string)o["loginid"] == a[0]);
            if (u == null)
                users.Add(u = new JObject { ["id"] = NextId(users), ["loginid"] = a[0], ["lastname"] = a[0], ["bdipCode"] = "",
                    ["telephone"] = "", ["hardId"] = "", ["bindNumber"] = 1, ["authorizedTime"] = "", ["balance"] = 0 });
            u["password"] = a.Length > 1 ? a[1] : "";
            Save("users.json", users);
        }

        static void Handle(HttpListenerContext ctx)
        {
            var req = ctx.Request;
            ReadParams(req);
            Console.WriteLine(req.HttpMethod + " " + req.RawUrl);
            BaseUrl = "http://" + req.Url.Authority + "/";
            string[] s = req.Url.AbsolutePath.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries).Select(Uri.UnescapeDataString).ToArray();
            string last = s.Length > 0 ? s[s.Length - 1] : "", last2 = s.Length > 1 ? s[s.Length - 2] + "/" + last : last;
            int fi = Array.IndexOf(s, "files");
            if (fi >= 0) { ServeFile(ctx, Path.Combine(s.Skip(fi).ToArray())); return; }
            JObject r = null;
            switch (last)
            {
                case "": Reply(ctx, "ok", 200, "text/plain"); return; // the date probe reads the Date header
                case "versions.json":
                    string v = Path.Combine(Data, "version.json");
                    if (File.Exists(v)) { Reply(ctx, File.ReadAllText(v), 200, "application/json; charset=utf-8"); return; }
                    break;
                case "actionv1": r = Action(Q("method")); break;
                case "actionupv2": r = Q("method") == "merge" ? Merge(Q("taskId"), Q("originFileName"), N("splitTotal")) : Block(); break;
                case "uploadAction.actionup": r = WholeFile(); break;
                case "addTreeMenu.action6":
                    var menus = Load("treemenus.json");
                    var m = new JObject { ["id"] = NextId(menus), ["name"] = Q("name"), ["projectid"] = Num(Q("projectid")),
                        ["parentId"] = N("list"), ["cost"] = Q("cost"), ["userId"] = N("userId") };
                    menus.Add(m);
                    Save("treemenus.json", menus);
                    r = Ok(m);
                    break;
                case "editTree.action9": r = Rename("treemenus.json", "name", Q("name")); break;
                case "ModelAuthority_selectGlobalAuthority.action":
                    var p = ById(Load("projects.json"), Q("projectid"));
                    var members = p == null ? new string[0] : (p["users"] ?? new JArray()).Select(x => (string)x).ToArray();
                    r = Ok(new JObject { ["bePermit"] = Q("userids").Split(',').All(members.Contains),
                        ["hrmList"] = new JArray(Load("users.json").Where(u => members.Contains((string)u["id"])).Select(u => Public((JObject)u))) });
                    break;
                case "calculationUpload.action":
                    if (Files.Count == 0) { r = Result("400", "no file", null); break; }
                    string cf = Path.Combine(Data, "files", "calculation", Q("lvmid"), Q("modelversion"), Path.GetFileName(Files.Keys.First()));
                    Directory.CreateDirectory(Path.GetDirectoryName(cf));
                    File.WriteAllBytes(cf, Files.Values.First());
                    r = Ok(new JValue(cf.Substring(Data.Length + 1).Replace('\\', '/')));
                    break;
                case "sdbtrun.action":
                    string sd = Path.Combine(Data, "files", "calculation", Q("lmvid"), Q("modelversion"));
                    r = Directory.Exists(sd) ? Ok(new JValue(Directory.GetFiles(sd).Length)) : Result("404", "no calculation uploaded", null);
                    break;
                case "clearWorkAmountByModel.action":
                    string cd = Path.Combine(Data, "files", "calculation", Q("modelId"));
                    int n = Directory.Exists(cd) ? Directory.GetFiles(cd, "*", SearchOption.AllDirectories).Length : 0;
                    if (n > 0) Directory.Delete(cd, true);
                    r = Ok(new JValue(n));
                    break;
                case "index.list":
                    if (s.Length < 4 || s[s.Length - 4] != "update") break;
                    r = JsonFile(Path.Combine("update", s[s.Length - 3], s[s.Length - 2], "index.list"));
                    foreach (var it in ((r["data"] as JObject)?["UpdateList"] as JArray) ?? new JArray())
                        if (!((string)it["Url"] ?? "").StartsWith("http")) it["Url"] = BaseUrl + "files/" + ((string)it["Url"] ?? "").TrimStart('/');
                    break;
                default:
                    if (last.EndsWith(".conf") && s.Length > 1 && s[s.Length - 2] == "config") r = JsonFile(Path.Combine("config", last));
                    else r = Cloud(last2);
                    break;
            }
            if (r == null) Reply(ctx, Result("404", "no route " + req.Url.AbsolutePath, null), 404);
            else Reply(ctx, r);
        }

        // private server: actionv1?method=...
        static JObject Action(string method)
        {
            switch (method)
            {
                case "login": return Login(Q("loginid"), Q("password"));
                case "getUserProjects":
                    return Ok(new JArray(UserProjects().Select(p => new JObject { ["id"] = p["id"], ["name"] = p["name"] })));
                case "getLmvByUserId":
                    var lvms = Load("lvms.json");
                    return Ok(new JArray(UserProjects().Select(p => new JObject { ["prj"] = new JObject { ["id"] = p["id"], ["name"] = p["name"] },
                        ["lvmList"] = new JArray(lvms.Where(l => (string)l["project"] == (string)p["id"])) })));
                case "getLvmFilePath": return FilePath(ById(Load("lvms.json"), Q("lmvid")), "url", "tdurl");
                case "getUserProjectModelTree": return Ok(Menus(Load("treemenus.json"), Load("lvms.json"), Q("projectid"), 0));
                case "createLvmUploadTask": return CreateTask(false);
                case "queryLvmUploadTask": return QueryTasks();
                case "updateLvmUploadTask":
                    var tasks = Load("tasks.json");
                    var t = Task(tasks, Q("taskid"));
                    if (t == null) return Result("404", "task not found", null);
                    t["filecounttotal"] = N("filecounttotal");
                    t["filecountsuccess"] = N("filecountsuccess");
                    t["updatetime"] = Now();
                    Save("tasks.json", tasks);
                    return Ok(t);
                case "addDownloadRecord": return Ok(Record("download"));
                case "getDownloadRecord":
                    return Ok(new JArray(Load("records.json").Where(x => (string)x["kind"] == "download" && (string)x["serialNumber"] == Q("serialNumber")
                        && (string)x["userid"] == Q("userid") && (string)x["clientNo"] == Q("clientNo"))));
                case "createTreeMenuGroup":
                    // treeMenuInfo: Base64 of a JSON array of folders {id (client uuid), name, fid (parent uuid or server id), projectid}
                    var folders = JArray.Parse(Encoding.UTF8.GetString(Convert.FromBase64String(Q("treeMenuInfo"))));
                    var menus = Load("treemenus.json");
                    var map = new JObject();
                    foreach (JObject f in folders)
                    {
                        string fid = (string)f["fid"] ?? "";
                        long id = NextId(menus);
                        menus.Add(new JObject { ["id"] = id, ["name"] = f["name"], ["projectid"] = Num((string)f["projectid"]),
                            ["parentId"] = map[fid] != null ? (long)map[fid] : (long.TryParse(fid, out long pid) ? pid : 0), ["cost"] = "", ["userId"] = 0 });
                        map[(string)f["id"]] = id;
                    }
                    Save("treemenus.json", menus);
                    return Ok(map);
            }
            return Result("404", "unknown method " + method, null);
        }

        // cloud server: /<group>/<name>
        static JObject Cloud(string route)
        {
            JArray users, list;
            JObject u;
            switch (route)
            {
                case "user/userInfo": return Login(Q("identifier"), Q("credential"));
                case "user/login":
                    var r = Login(Q("identifier"), Q("credential"));
                    if ((string)r["code"] == "200") r["data"] = new JObject { ["userId"] = r["data"]["id"], ["treeId"] = Q("treeId") };
                    return r;
                case "master/requestLicense": return Ok(Record("licence"));
                case "user/getUserInfoById":
                    u = ById(Load("users.json"), Q("userid"));
                    return u == null ? Result("404", "user not found", null) : Ok(new JArray(new JObject { ["id"] = u["id"],
                        ["hardId"] = u["hardId"], ["bindNumber"] = u["bindNumber"], ["authorizedTime"] = u["authorizedTime"] }));
                case "user/updateHardIdById":
                    users = Load("users.json");
                    u = ById(users, Q("userid"));
                    if (u == null) return Result("404", "user not found", null);
                    var ids = ((string)u["hardId"] ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).ToList();
                    if (Q("hardid") != "" && !ids.Contains(Q("hardid")))
                    {
                        if (ids.Count >= ((int?)u["bindNumber"] ?? 0)) return Result("403", "no binding left", null);
                        ids.Add(Q("hardid"));
                    }
                    u["hardId"] = string.Join(",", ids);
                    if (Q("telephone") != "") u["telephone"] = Q("telephone");
                    Save("users.json", users);
                    return Ok(Public(u));
                case "user/smsVerifier":
                    if (ByField(Load("users.json"), "telephone", Q("telephone")) == null) return Result("404", "telephone not found", null);
                    P["code"] = new Random().Next(100000, 1000000).ToString();
                    Record("sms");
                    return Ok(null);
                case "user/getVerifierCode":
                    var sms = Load("records.json").LastOrDefault(x => (string)x["kind"] == "sms" && (string)x["telephone"] == Q("telephone"));
                    u = ByField(Load("users.json"), "telephone", Q("telephone"));
                    return sms == null || u == null || (string)sms["code"] != Q("verifierCode") ? Result("401", "验证码错误", null) : Ok(Public(u));
                case "user/getClientToken":
                    u = ByField(Load("users.json"), "clientToken", Q("clientToken"));
                    return u == null ? Result("404", "token not found", null) : Ok(Public(u));
                case "user/checkModelTrans":
                    u = ById(Load("users.json"), Q("u"));
                    if (u == null || !string.Equals(Q("t"), Md5Hex(Encoding.UTF8.GetBytes(Q("u"))), StringComparison.OrdinalIgnoreCase))
                        return Result("403", "user or token refused", null);
                    long balance = (long?)u["balance"] ?? 0;
                    return Ok(new JObject { ["balance"] = balance, ["userName"] = u["lastname"], ["isModelTrans"] = balance > 0 });
                case "modeltree/getOfflineAllChildTreeNodeByUserId": return Ok(Nodes(Load("modeltree.json"), 0));
                case "modeltree/getTotalSharedModel":
                    return Ok(new JArray(Load("modeltree.json").Where(x => (int?)x["nodeType"] == 1 && ((string)x["enable"] ?? "1") == Enable()
                        && ((string)x["userId"] == Q("userId") || (x["sharedTo"] ?? new JArray()).Any(y => (string)y == Q("userId"))))
                        .Select(x => { var c = (JObject)x.DeepClone(); c["url"] = x["file3dUrl"]; return c; })));
                case "modeltree/createNewTreeNode":
                    list = Load("modeltree.json");
                    var node = new JObject { ["id"] = NextId(list), ["nodeName"] = Q("nodeName"), ["nodeType"] = N("nodeType"), ["parentId"] = N("parentId"),
                        ["userId"] = N("userId"), ["userName"] = Q("userName"), ["modelVersion"] = 0, ["enable"] = 1 };
                    list.Add(node);
                    Save("modeltree.json", list);
                    return Ok(node);
                case "modeltree/updateModelTree": return Rename("modeltree.json", "nodeName", Q("nodeName"));
                case "modeluploadtask/createbimModelUploadTask":
                case "modeluploadtask/createModelUploadTask": return CreateTask(true);
                case "modeluploadtask/querybimModelUploadTask": return QueryTasks();
                case "modeluploadtask/getLvmFilePath": return FilePath(ById(Load("modeltree.json"), Q("treeid")), "file3dUrl", "file2dUrl");
                case "modeluploadtask/uploadModelByRenreViaApi": return WholeFile();
                case "modeluploadtaskv2/uploadModelByRenreViaApi": return Block();
                case "modeluploadtaskv2/mutiThreadMerageFile": return Merge(Q("taskId"), Q("name"), N("total"));
                case "modelFileRvt/getModelByTransState":
                    list = Load("trans.json");
                    var hits = list.Where(x => ((long?)x["transState"] ?? 0) == N("transState")).ToList();
                    if (Q("refresh") == "1" && N("transState") == 0)
                    {
                        foreach (var x in hits) x["transState"] = 1; // handed over to conversion
                        Save("trans.json", list);
                    }
                    return Ok(new JArray(hits.Select(x =>
                    {
                        var c = (JObject)x.DeepClone();
                        string f = Path.Combine(Data, "files", "trans", (string)x["physicalAddress"] ?? "");
                        c["networkAddress"] = BaseUrl + "files/trans/" + Uri.EscapeDataString((string)x["physicalAddress"] ?? "");
                        c["fileMd5"] = File.Exists(f) ? Md5Hex(File.ReadAllBytes(f)) : "";
                        return c;
                    })));
                case "modelFileRvt/updateTransState":
                    list = Load("trans.json");
                    var tr = ByField(list, "guid", Q("guid"));
                    if (tr == null) return Result("404", "guid not found", null);
                    tr["transState"] = N("state");
                    tr["worker"] = Q("code");
                    Save("trans.json", list);
                    return Ok(tr);
            }
            return null;
        }

        static JObject Login(string id, string password)
        {
            var u = Load("users.json").OfType<JObject>().FirstOrDefault(o => id != "" && ((string)o["loginid"] == id || (string)o["telephone"] == id));
            return u == null || (string)u["password"] != password ? Result("401", "用户名或密码错误", null) : Ok(Public(u));
        }

        static IEnumerable<JToken> UserProjects() =>
            Load("projects.json").Where(p => (p["users"] ?? new JArray()).Any(x => (string)x == Q("userid")));

        static JArray Menus(JArray menus, JArray lvms, string projectid, long parent)
        {
            var r = new JArray();
            foreach (var m in menus.Where(x => (string)x["projectid"] == projectid && ((long?)x["parentId"] ?? 0) == parent))
            {
                long id = (long)m["id"];
                var subs = Menus(menus, lvms, projectid, id);
                r.Add(new JObject { ["id"] = id, ["name"] = m["name"], ["cost"] = m["cost"], ["list"] = projectid, ["parentId"] = parent,
                    ["root"] = parent == 0, ["parent"] = subs.Count > 0, ["subTreeMenu"] = subs,
                    ["subLvmNodes"] = new JArray(lvms.Where(l => (string)l["treeid"] == id.ToString())) });
            }
            return r;
        }

        static JArray Nodes(JArray all, long parent) =>
            new JArray(all.Where(x => (string)x["userId"] == Q("userId") && ((long?)x["parentId"] ?? 0) == parent && ((string)x["enable"] ?? "1") == Enable())
                .Select(x => { var c = (JObject)x.DeepClone(); c["childTreeModel"] = Nodes(all, (long)x["id"]); return c; }));

        static string Enable() => Q("enable") == "" ? "1" : Q("enable");

        static JObject Rename(string file, string field, string name)
        {
            var list = Load(file);
            var o = ById(list, Q("id"));
            if (o == null) return Result("404", "node not found", null);
            o[field] = name;
            Save(file, list);
            return Ok(o);
        }

        // the files of a model: everything under files/models/<first segment of its url>
        static JObject FilePath(JObject model, string url3d, string url2d)
        {
            if (model == null) return Result("404", "model not found", null);
            if (Q("modelVersion") != "" && Q("modelVersion") != (string)model["modelVersion"]) return Result("404", "model version not found", null);
            string d3 = FirstSegment((string)model[url3d]), d2 = FirstSegment((string)model[url2d]);
            return Ok(new JObject { ["modelFileSaveDir"] = "files/models", ["urlFileList"] = ModelFiles(d3), ["tdurlFileList"] = d2 == d3 ? new JArray() : ModelFiles(d2) });
        }

        static string FirstSegment(string url)
        {
            url = (url ?? "").TrimStart('/');
            return url.IndexOf('/') < 0 ? "" : url.Substring(0, url.IndexOf('/'));
        }

        static JArray ModelFiles(string dir)
        {
            string root = Path.Combine(Data, "files", "models", dir);
            if (dir == "" || !Directory.Exists(root)) return new JArray();
            return new JArray(Directory.GetFiles(root, "*", SearchOption.AllDirectories).OrderBy(f => f)
                .Select(f => dir + "/" + f.Substring(root.Length + 1).Replace('\\', '/')));
        }

        // upload tasks: private createLvmUploadTask adds or updates an lvm, cloud create*UploadTask adds a model node
        static JObject CreateTask(bool cloud)
        {
            var tasks = Load("tasks.json");
            string taskid = Q("taskid") != "" ? Q("taskid") : Guid.NewGuid().ToString("N");
            var old = Task(tasks, taskid);
            if (old != null) return Ok(old);
            JObject model;
            if (cloud)
            {
                var nodes = Load("modeltree.json");
                nodes.Add(model = new JObject { ["id"] = NextId(nodes), ["nodeName"] = Q("nodeName"), ["nodeType"] = 1, ["parentId"] = N("parentId"),
                    ["userId"] = N("userId"), ["userName"] = Q("userName"), ["modelName"] = Q("modelName"), ["file3dUrl"] = "", ["file2dUrl"] = "",
                    ["modelVersion"] = 1, ["enable"] = 1, ["sharedTo"] = new JArray() });
                Save("modeltree.json", nodes);
            }
            else
            {
                var lvms = Load("lvms.json");
                string[] upd = Q("updateLvmid").Split(new[] { "@#@" }, StringSplitOptions.None); // "<lvmid>@#@version|noversion"
                model = ById(lvms, upd[0]);
                if (model == null)
                    lvms.Add(model = new JObject { ["id"] = NextId(lvms), ["name"] = Q("modelname"), ["project"] = Num(Q("project")), ["treeid"] = N("treeid"),
                        ["modelVersion"] = 1, ["url"] = "", ["tdurl"] = "", ["userid"] = N("userid"), ["username"] = Q("username") });
                else if (upd.Length > 1 && upd[1] == "version")
                    model["modelVersion"] = (long)model["modelVersion"] + 1;
                Save("lvms.json", lvms);
            }
            var task = new JObject { ["id"] = NextId(tasks), ["taskid"] = taskid, ["cloud"] = cloud, ["lvmid"] = cloud ? 0 : model["id"],
                ["treeid"] = cloud ? model["id"] : N("treeid"), ["modelName"] = Q(cloud ? "modelName" : "modelname"), ["project"] = Num(Q("project")),
                ["path"] = Q("path"), ["uploadtype"] = Q("uploadtype"), ["clientNo"] = Q("clientNo"), ["userid"] = N(cloud ? "userId" : "userid"),
                ["username"] = Q(cloud ? "userName" : "username"), ["filecounttotal"] = N("filecounttotal"), ["filecountsuccess"] = 0,
                ["sourcefile"] = Q("sourcefile"), ["urlOf3D"] = Q(cloud ? "file3dUrl" : "urlOf3D"), ["urlOf2D"] = Q(cloud ? "file2dUrl" : "urlOf2D"),
                ["uploadMode"] = Q("uploadMode"), ["createtime"] = Now(), ["updatetime"] = Now(), ["merged"] = false, ["files"] = new JArray() };
            tasks.Add(task);
            Save("tasks.json", tasks);
            return Ok(task);
        }

        static JObject QueryTasks() =>
            Ok(new JArray(Load("tasks.json").Where(t => (string)t["userid"] == Q("userid") && (string)t["clientNo"] == Q("clientNo") && !(bool)t["merged"])));

        // one block of a task's zip: stored as blocks/<taskid>/<fileIndex> when its MD5 fits fileIndexCode
        static JObject Block()
        {
            var tasks = Load("tasks.json");
            var task = Task(tasks, Q("taskId"));
            if (task == null || Files.Count == 0) return Result("404", "task or block not found", null);
            byte[] b = Files.Values.First();
            if (Q("fileIndexCode") != "" && !Md5Fits(b, Q("fileIndexCode"))) return Result("400", "block md5 mismatch", null);
            string dir = Path.Combine(Data, "blocks", Q("taskId"));
            Directory.CreateDirectory(dir);
            File.WriteAllBytes(Path.Combine(dir, N("fileIndex").ToString()), b);
            task["filecountsuccess"] = Directory.GetFiles(dir).Length;
            task["updatetime"] = Now();
            Save("tasks.json", tasks);
            return Ok(new JObject { ["fileIndex"] = N("fileIndex"), ["filecountsuccess"] = task["filecountsuccess"] });
        }

        // joins blocks 0..total-1 into files/models/<dir>/<name>, unzips it there and points the model at it
        static JObject Merge(string taskid, string name, long total)
        {
            var tasks = Load("tasks.json");
            var task = Task(tasks, taskid);
            if (task == null) return Result("404", "task not found", null);
            string dir = Path.Combine(Data, "blocks", taskid);
            var missing = Enumerable.Range(0, (int)total).Where(i => !File.Exists(Path.Combine(dir, i.ToString()))).ToList();
            if (total < 1 || missing.Count > 0) return Result("400", "missing blocks " + string.Join(",", missing), null);
            string mdir = ModelDir(task), target = Path.Combine(Data, "files", "models", mdir), file = Path.Combine(target, Path.GetFileName(name));
            Directory.CreateDirectory(target);
            using (var fs = File.Create(file))
                for (int i = 0; i < total; i++)
                {
                    byte[] b = File.ReadAllBytes(Path.Combine(dir, i.ToString()));
                    fs.Write(b, 0, b.Length);
                }
            try
            {
                using (var zip = ZipFile.OpenRead(file))
                    foreach (var e in zip.Entries.Where(e => e.Name != ""))
                    {
                        string t = Path.Combine(target, e.FullName.Replace('\\', '/'));
                        Directory.CreateDirectory(Path.GetDirectoryName(t));
                        e.ExtractToFile(t, true);
                    }
            }
            catch (InvalidDataException) { } // not a zip: the file itself is the model
            Directory.Delete(dir, true);
            task["filecountsuccess"] = total;
            Finish(task, mdir, Path.GetFileName(name));
            Save("tasks.json", tasks);
            return Ok(task);
        }

        // a whole file of a task (isapi=10): stored under the model's folder at subpath/fileName
        static JObject WholeFile()
        {
            var tasks = Load("tasks.json");
            var task = Task(tasks, Q("taskid"));
            if (task == null || Files.Count == 0) return Result("404", "task or file not found", null);
            string rel = (Q("subpath").Replace('\\', '/').Trim('/') + "/" + Q("fileName")).TrimStart('/');
            string f = Path.Combine(Data, "files", "models", ModelDir(task), rel);
            Directory.CreateDirectory(Path.GetDirectoryName(f));
            File.WriteAllBytes(f, Files.Values.First());
            var got = (JArray)task["files"];
            if (!got.Any(x => (string)x == rel)) got.Add(rel);
            task["filecountsuccess"] = got.Count;
            task["updatetime"] = Now();
            if (got.Count >= (long)task["filecounttotal"]) Finish(task, ModelDir(task), rel);
            Save("tasks.json", tasks);
            return Ok(task);
        }

        static string ModelDir(JObject task) => (bool)task["cloud"] ? "t" + task["treeid"] : "m" + task["lvmid"];

        static void Finish(JObject task, string mdir, string defaultFile)
        {
            task["merged"] = true;
            task["updatetime"] = Now();
            bool cloud = (bool)task["cloud"];
            string file = cloud ? "modeltree.json" : "lvms.json";
            var list = Load(file);
            var model = ById(list, (string)task[cloud ? "treeid" : "lvmid"]);
            if (model == null) return;
            string u3 = ((string)task["urlOf3D"]).TrimStart('/'), u2 = ((string)task["urlOf2D"]).TrimStart('/');
            model[cloud ? "file3dUrl" : "url"] = mdir + "/" + (u3 != "" ? u3 : defaultFile);
            model[cloud ? "file2dUrl" : "tdurl"] = u2 != "" ? mdir + "/" + u2 : "";
            Save(file, list);
        }

        static void ServeFile(HttpListenerContext ctx, string rel)
        {
            string f = Path.Combine(Data, rel);
            var res = ctx.Response;
            if (!File.Exists(f)) { Reply(ctx, Result("404", "file not found", null), 404); return; }
            long len = new FileInfo(f).Length, from = 0, to = len - 1;
            string range = ctx.Request.Headers["Range"];
            if (range != null && range.StartsWith("bytes="))
            {
                string[] ft = range.Substring(6).Split('-');
                long.TryParse(ft[0], out from);
                if (ft.Length > 1 && long.TryParse(ft[1], out long end) && end < to) to = end;
                if (from >= len)
                {
                    res.StatusCode = 416;
                    res.AddHeader("Content-Range", "bytes */" + len);
                    res.Close();
                    return;
                }
                res.StatusCode = 206;
                res.AddHeader("Content-Range", "bytes " + from + "-" + to + "/" + len);
            }
            res.AddHeader("Accept-Ranges", "bytes");
            res.ContentType = "application/octet-stream";
            res.ContentLength64 = to + 1 - from;
            byte[] buf = new byte[81920];
            using (var fs = File.OpenRead(f))
            {
                fs.Seek(from, SeekOrigin.Begin);
                for (long left = to + 1 - from; left > 0;)
                {
                    int got = fs.Read(buf, 0, (int)Math.Min(buf.Length, left));
                    res.OutputStream.Write(buf, 0, got);
                    left -= got;
                }
            }
            res.Close();
        }

        // ---- request parameters: query string, urlencoded body, multipart fields and files ----
        static void ReadParams(HttpListenerRequest req)
        {
            P = new Dictionary<string, string>();
            Files = new Dictionary<string, byte[]>();
            int q = req.RawUrl.IndexOf('?');
            if (q >= 0) AddPairs(req.RawUrl.Substring(q + 1));
            if (!req.HasEntityBody) return;
            byte[] body;
            using (var ms = new MemoryStream()) { req.InputStream.CopyTo(ms); body = ms.ToArray(); }
            string ct = req.ContentType ?? "";
            var bm = Regex.Match(ct, "boundary=\"?([^\";]+)");
            if (ct.StartsWith("multipart/form-data") && bm.Success) ReadMultipart(body, bm.Groups[1].Value);
            else AddPairs(Encoding.UTF8.GetString(body));
        }

        static void AddPairs(string s)
        {
            foreach (var pair in s.Split('&').Where(x => x != ""))
            {
                int i = pair.IndexOf('=');
                P[WebUtility.UrlDecode(i < 0 ? pair : pair.Substring(0, i))] = i < 0 ? "" : WebUtility.UrlDecode(pair.Substring(i + 1));
            }
        }

        static void ReadMultipart(byte[] body, string boundary)
        {
            byte[] sep = Encoding.ASCII.GetBytes("--" + boundary), crlf2 = Encoding.ASCII.GetBytes("\r\n\r\n");
            int pos = IndexOf(body, sep, 0);
            while (pos >= 0)
            {
                int start = pos + sep.Length + 2, next = IndexOf(body, sep, start);
                if (next < 0) break;
                int headEnd = IndexOf(body, crlf2, start);
                if (headEnd < 0 || headEnd > next) break;
                string head = Encoding.UTF8.GetString(body, start, headEnd - start);
                byte[] part = new byte[Math.Max(0, next - 2 - headEnd - 4)];
                Array.Copy(body, headEnd + 4, part, 0, part.Length);
                var name = Regex.Match(head, "[; ]name=\"([^\"]*)\"").Groups[1].Value;
                var file = Regex.Match(head, "filename=\"([^\"]*)\"");
                if (file.Success) Files[file.Groups[1].Value] = part;
                else P[name] = Encoding.UTF8.GetString(part);
                pos = next;
            }
        }

        static int IndexOf(byte[] a, byte[] b, int from)
        {
            for (int i = from; i <= a.Length - b.Length; i++)
            {
                int j = 0;
                while (j < b.Length && a[i + j] == b[j]) j++;
                if (j == b.Length) return i;
            }
            return -1;
        }

        // ---- store and answers ----
        static string Q(string key) => P.TryGetValue(key, out string v) ? v : "";
        static long N(string key) => long.TryParse(Q(key), out long v) ? v : 0;
        static JToken Num(string s) => long.TryParse(s, out long v) ? new JValue(v) : string.IsNullOrEmpty(s) ? new JValue(0) : new JValue(s);
        static string Now() => DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

        static JArray Load(string name)
        {
            string f = Path.Combine(Data, name);
            return File.Exists(f) ? JArray.Parse(File.ReadAllText(f)) : new JArray();
        }

        static void Save(string name, JArray a) => File.WriteAllText(Path.Combine(Data, name), a.ToString());
        static long NextId(JArray a) => a.Count == 0 ? 1 : a.Max(o => (long?)o["id"] ?? 0) + 1;
        static JObject ById(JArray a, string id) => ByField(a, "id", id);
        static JObject ByField(JArray a, string field, string value) => value == "" ? null : a.OfType<JObject>().FirstOrDefault(o => (string)o[field] == value);
        static JObject Task(JArray tasks, string taskid) => ByField(tasks, "taskid", taskid);

        static JObject Public(JObject u)
        {
            var c = (JObject)u.DeepClone();
            c.Remove("password");
            return c;
        }

        static JObject Record(string kind)
        {
            var list = Load("records.json");
            var r = JObject.FromObject(P);
            r["kind"] = kind;
            r["id"] = NextId(list);
            r["time"] = Now();
            list.Add(r);
            Save("records.json", list);
            return kind == "sms" ? null : r;
        }

        static JObject JsonFile(string rel)
        {
            string f = Path.Combine(Data, rel);
            return File.Exists(f) ? Ok(JToken.Parse(File.ReadAllText(f))) : Result("404", rel + " not found", null);
        }

        static string Md5Hex(byte[] b)
        {
            using (var m = MD5.Create()) return BitConverter.ToString(m.ComputeHash(b)).Replace("-", "").ToLowerInvariant();
        }

        static bool Md5Fits(byte[] b, string code)
        {
            using (var m = MD5.Create())
            {
                byte[] h = m.ComputeHash(b);
                return string.Equals(code, BitConverter.ToString(h).Replace("-", ""), StringComparison.OrdinalIgnoreCase) || code == Convert.ToBase64String(h);
            }
        }

        static JObject Ok(JToken data) => Result("200", "", data);

        static JObject Result(string code, string msg, JToken data) =>
            new JObject { ["code"] = code, ["msg"] = msg, ["message"] = msg, ["data"] = data ?? JValue.CreateNull() };

        static void Reply(HttpListenerContext ctx, JObject r, int status = 200) =>
            Reply(ctx, r.ToString(Formatting.None), status, "application/json; charset=utf-8");

        static void Reply(HttpListenerContext ctx, string body, int status, string type)
        {
            byte[] b = Encoding.UTF8.GetBytes(body);
            ctx.Response.StatusCode = status;
            ctx.Response.ContentType = type;
            ctx.Response.ContentLength64 = b.Length;
            ctx.Response.OutputStream.Write(b, 0, b.Length);
            ctx.Response.Close();
        }
    }
}
