/*
 * Covers two settings that come from the server. The first test writes a version file naming
 * version 2.1 with number 21 and runs UpdateTask with AppData.AppVersionId at 21, then at 20. Only
 * the lower id may raise update_new_version, carrying the file's VersionEntity. The second test
 * adds three users with different hardware ids, bind counts and authorised dates, and sets the
 * client number. For each user it runs AppData.selectAllById and expects isTransformationModel to
 * be "true" only for the user whose hardId list holds the client number and whose date is today.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json.Linq;
using Xunit;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.Version;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Task;

namespace ZenlaVia.Core.Tests.Jobs
{
    [Collection("Jobs")]
    public class SettingsJobTests
    {
        readonly JobsFixture server;
        public SettingsJobTests(JobsFixture server) { this.server = server; }

        [Fact]
        public void The_version_check_reports_a_newer_version_from_the_version_file_of_the_setting()
        {
            server.Start("1");
            File.WriteAllText(Path.Combine(server.Data, "version.json"), "{\"currentVersion\": {\"version\": \"2.1\", \"number\": 21}, \"historyVersions\": []}");
            var seen = new List<VersionEntity>();
            AutoUpdateService.OnClickMouseDelegate listen = (code, data, sender, e) => { if (code == "update_new_version") seen.Add((VersionEntity)data); };
            AutoUpdateService.Instance.OnClickMouse += listen;
            try
            {
                // Equal numbers must raise nothing; only the run at 20, below the file's 21, may
                // report.
                AppData.AppVersionId = 21;
                UpdateTask.Instance.RunTask();
                Assert.Empty(seen);
                AppData.AppVersionId = 20;
                UpdateTask.Instance.RunTask();
            }
            finally { AutoUpdateService.Instance.OnClickMouse -= listen; }

            Assert.Equal("2.1", seen.Single().currentVersion.version);
        }

        [Fact]
        public void Conversion_is_allowed_only_within_the_authorised_time_on_a_bound_computer()
        {
            server.Start("2");
            string file = Path.Combine(server.Data, "users.json");
            var users = JArray.Parse(File.ReadAllText(file));
            // The user expected to pass is authorised until today in UTC, so the date has not
            // passed when it is checked.
            string today = DateTime.UtcNow.ToString("yyyy-MM-dd");
            users.Add(new JObject { ["id"] = 91, ["loginid"] = "bound", ["hardId"] = "02:42:AC:11:00:02,0A:0B:0C:0D:0E:0F", ["bindNumber"] = 2, ["authorizedTime"] = today });
            // This user matches the client number but has a past date, so its "false" comes from
            // the date alone.
            users.Add(new JObject { ["id"] = 92, ["loginid"] = "expired", ["hardId"] = "02:42:AC:11:00:02", ["bindNumber"] = 1, ["authorizedTime"] = "2020-01-01" });
            // This user has a far-future date but a hardId without the client number, so its
            // "false" comes from the binding alone.
            users.Add(new JObject { ["id"] = 93, ["loginid"] = "unbound", ["hardId"] = "0A:0B:0C:0D:0E:0F", ["bindNumber"] = 1, ["authorizedTime"] = "2099-12-31" });
            File.WriteAllText(file, users.ToString());
            AppData.ClientNo = "02:42:AC:11:00:02";

            Assert.Equal(new[] { "true", "false", "false" }, new[] { 91, 92, 93 }.Select(id =>
            {
                // Reset before each call so each result comes from this user's selectAllById run,
                // not the previous one.
                AppData.isTransformationModel = null;
                AppData.MyInfo = new Model.Api.UserDto { id = id };
                AppData.selectAllById();
                return AppData.isTransformationModel;
            }));
        }
    }
}
