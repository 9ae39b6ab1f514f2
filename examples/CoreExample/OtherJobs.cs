// CoreExample, the core's other jobs (after the start and login in Program.Main, against the same BdipServer): the
// nginx keeper, configuration auto update, the version check, the entitlement check, the cloud conversion worker
// (ApiKind "2" only) and the statistics/language relays. The version file and the date probe are the app settings
// RenreViaUpdateUrl and NetDateTimeUrl (App.config: the README's server on 127.0.0.1:8765).
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.ModelTrans;
using ZenlaVia.Core.Model.Update;
using ZenlaVia.Core.Model.Version;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Task;
using ZenlaVia.Core.Task.Trans;
using ZenlaVia.Core.Utils;
using static CoreExample.Program;

namespace CoreExample
{
    /// <summary>
    /// Runs each of the core's remaining jobs in turn. Each job is started, then polled in a capped
    /// sleep loop, its outcome printed, and most are stopped afterwards.
    /// </summary>
    static class OtherJobs
    {
        public static void Run(string serverUrl)
        {
            // the installer's part: the Nginx folder shipped with the program, in the program folder
            string nginx = WpfApplicationHelper.ApplicationNginxPathName, shipped = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Nginx");
            // Copies every shipped file that is not already present, so files already in the
            // target folder, such as a rewritten nginx.conf, are kept. Substring drops the shipped
            // folder and its separator to leave the relative path.
            foreach (string f in Directory.GetFiles(shipped, "*", SearchOption.AllDirectories))
            {
                string to = Path.Combine(nginx, f.Substring(shipped.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(to));
                if (!File.Exists(to)) File.Copy(f, to);
            }

            // 1. nginx keeper: a free port of 16888-16897 into nginx.conf, nginx restarted through its scripts
            BackgroundTask.Instance.StartTask();
            bool up = false;
            // Waits up to 50 × 200 ms = 10 s for a port to be assigned and the health probe to
            // answer. Assigning inside the condition keeps the last result in up.
            for (int i = 0; i < 50 && !(up = AppData.serverPort != null && BdipApi.CheckLocalServerUrl().ReadIsOk()); i++) Thread.Sleep(200);
            Print("nginx", "port " + AppData.serverPort + ", health probe " + AppData.LocalServerUrl + "index.html " + (up ? "ok" : "no answer"));
            string html = Path.GetFullPath(Path.Combine(nginx, "html"));
            string model = Directory.Exists(AppData.LocalModelFullPath) ? Directory.GetFiles(AppData.LocalModelFullPath, "*", SearchOption.AllDirectories).FirstOrDefault() : null;
            // A model is fetched over HTTP only when it lies under the nginx html folder, because
            // nginx can only serve that folder.
            if (model != null && Path.GetFullPath(model).StartsWith(html))
            {
                string url = "http://127.0.0.1:" + AppData.serverPort + Path.GetFullPath(model).Substring(html.Length).Replace('\\', '/');
                Print("nginx", url + " " + Get(url) + ", the file has " + new FileInfo(model).Length + " bytes");
            }

            // 2. configuration and auto update (AutoUpdateTask: each platform's update index, newer items unzipped)
            AutoUpdateTask.Instance.StartTask();
            string code = AppData.BdipCode, index = WpfApplicationHelper.GetApplicationUpdateIndexList(code, 0);
            UpdateListEntity list = null;
            // Re-reads the update index up to 50 times, 200 ms apart, until it reports all items
            // done. It can end with null or a partial list.
            for (int i = 0; i < 50 && !(list != null && list.HasAllSuccess); i++)
            {
                Thread.Sleep(200);
                list = File.Exists(index) ? JsonHelper.Deserialize<UpdateListEntity>(FileAccessHelper.ReaderTxtFile(index)) : null;
            }
            // A missing index prints nothing, rather than throwing.
            foreach (var item in list == null ? new UpdateItemEntity[0] : list.UpdateList.ToArray())
                Print("auto update", code + " " + item.Id + " kind " + item.Kind + " " + item.Ver1 + "." + item.Ver2 + ": " + item.DownState + ", " + item.Install);
            string notice = Path.Combine(WpfApplicationHelper.ApplicationPath, "Conf", "notice.txt");
            Print("auto update", notice + ": " + (File.Exists(notice) ? File.ReadAllText(notice).Trim() : "missing"));
            AutoUpdateTask.Instance.StopTask();

            // 3. version check
            AutoUpdateService.Instance.OnClickMouse += (c, data, sender, e) =>
            {
                if (c == "update_new_version") Print("event", c + " " + ((VersionEntity)data).currentVersion.version + " (" + ((VersionEntity)data).currentVersion.number + ")");
            };
            UpdateTask.Instance.RunTask();
            // Prints "none" when no online version was fetched.
            Print("version check", "installed " + AppData.AppVersionId + ", online " + (AppData.OnlineVersionEntity?.currentVersion?.number.ToString() ?? "none") + ", newer " + AppData.IsLocalVersionEntityNew);

            if (AppData.IsApiKind2Cloud)
            {
                // 4. entitlement check, before and after this computer is bound to the account (as the registration form binds it)
                AppData.selectAllById();
                Print("entitlement", "client " + AppData.ClientNo + ": isTransformationModel " + AppData.isTransformationModel);
                // Binding happens only when the first query does not return exactly "true", and
                // the query is then repeated to show the new state.
                if (AppData.isTransformationModel != "true")
                {
                    Print("entitlement", "bind: " + CloudBdipApi.UpdateHardIdById(AppData.MyInfo.id, AppData.ClientNo, 1, "").code);
                    AppData.selectAllById();
                    Print("entitlement", "client " + AppData.ClientNo + ": isTransformationModel " + AppData.isTransformationModel);
                }

                // 5. cloud conversion worker: the installer's part is the converter where the start-up looks for it
                string cli = AppData.ModelTransEntityData.CommandRevitPath;
                Directory.CreateDirectory(Path.GetDirectoryName(cli));
                // Overwrite is on, so the shipped converter replaces any copy already at that
                // path.
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ForgeEngineRvtCLI.exe"), cli, true);
                DownLoadTransSourceFileTask.Instance.StartTask();
                ModelTransTask.Instance.StartTask();
                ModelTransUploadTask.Instance.StartTask();
                var done = new System.Collections.Generic.List<ModelfileInfo>();
                // Polls for up to 300 × 200 ms = 60 s until at least one model is returned. A
                // failed or empty response keeps the previous list.
                for (int i = 0; i < 300 && done.Count == 0; i++)
                {
                    Thread.Sleep(200);
                    ResultEntity r = CloudBdipApi.GetModelByTransState(2, "0");
                    done = r.ReadIsOk() ? JsonHelper.Deserialize<System.Collections.Generic.List<ModelfileInfo>>(r.data) ?? done : done;
                }
                ModelTransUploadTask.Instance.StopTask();
                ModelTransTask.Instance.StopTask();
                // The download stage is toggled rather than stopped, and the print afterwards
                // shows whether it is still running.
                DownLoadTransSourceFileTask.Instance.ToggleTask();
                foreach (var m in done)
                    Print("cloud conversion", m.guid + " " + m.physicalAddress + ": downloaded " + m.DownloadSuccess + ", converted " + m.ModelTransSuccess
                        + " (" + string.Join(", ", FileAccessHelper.FindAllSubFile(m.ModelCloudTransProcessPath).Select(f => f.Name)) + "), zip " + m.ProcessZipFileSize + " bytes, state " + m.transState);
                Print("cloud conversion", "download stage running after its toggle: " + ZenlaVia.Core.Service.Trans.DownLoadTransSourceFileService.Instance.Running);
            }

            // 6. statistics and relays
            TongjiService.Instance.OnClickMouse += (c, data, sender, e) => Print("event", c);
            LanguageService.Instance.OnClickMouse += (c, data, sender, e) => Print("event", c + " " + data);
            TongjiTask.Instance.StartTask();
            LanguageService.Instance.OnClickMouseInvoke("command_change_lang", "en-US");
            TongjiTask.Instance.StopTask();
        }

        static string Get(string url)
        {
            // Returns the byte count, or the WebException message on an HTTP or network error. Any
            // other exception propagates.
            try { using (var wc = new WebClient()) return wc.DownloadData(url).Length + " bytes"; }
            catch (WebException e) { return e.Message; }
        }
    }
}
