/*
 * Seeds the stub server with projects, models and a model tree, then loads the model list for the
 * same user under both API kinds. With kind 1, only model 7 of project 1, whose users include user
 * 1, is listed, and model 8 of project 2 is left out. With kind 2 the tree is used instead. Node
 * 5, owned by user 2 but shared to user 1, is listed. Node 6, shared with no one, is not listed,
 * and neither is node 4, which has nodeType 0 and no file.
 */
using System.Linq;
using Xunit;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Service;

namespace ZenlaVia.Core.Tests.Jobs
{
    [Collection("Jobs")]
    public class ProjectsJobTests
    {
        readonly JobsFixture server;
        public ProjectsJobTests(JobsFixture server) { this.server = server; }

        [Fact]
        public void LoadProjectModels_lists_the_users_project_models_and_the_models_shared_with_him()
        {
            server.Put("projects.json", new[] { new { id = 1, name = "Tower", users = new[] { 1 } }, new { id = 2, name = "Other", users = new[] { 2 } } });
            server.Put("lvms.json", new[] { new { id = 7, name = "Arch", project = 1, modelVersion = 2, url = "m7/3d.svf" }, new { id = 8, name = "Not mine", project = 2, modelVersion = 1, url = "m8/3d.svf" } });
            server.Put("modeltree.json", new object[] {
                new { id = 5, nodeType = 1, userId = 2, sharedTo = new[] { 1 }, modelVersion = 3, file3dUrl = "t5/3d.svf", enable = 1 },
                new { id = 6, nodeType = 1, userId = 2, sharedTo = new int[0], modelVersion = 1, file3dUrl = "t6/3d.svf", enable = 1 },
                new { id = 4, nodeType = 0, userId = 1, sharedTo = new int[0], modelVersion = 0, enable = 1 } });

            server.Start("1");
            AppData.MyInfo = new UserDto { id = 1, loginid = "alice" };
            // Cleared before each load so the asserted keys come from this load alone; keys join
            // id and version, as id 5 at modelVersion 3 gives "5_3".
            ProjecModelService.Instance.ModelVersionList = null;
            ProjecModelService.Instance.LoadProjectModels();
            Assert.Equal(new[] { "7_2" }, ProjecModelService.Instance.ModelVersionList.Keys);
            Assert.Equal("m7/3d.svf", ProjecModelService.Instance.ModelVersionList["7_2"].url);

            // Start for kind 2 resets AppData.MyInfo to null, which is why the user is set again
            // on the next line.
            server.Start("2");
            AppData.MyInfo = new UserDto { id = 1, loginid = "alice" };
            ProjecModelService.Instance.ModelVersionList = null;
            ProjecModelService.Instance.LoadProjectModels();
            Assert.Equal(new[] { "5_3" }, ProjecModelService.Instance.ModelVersionList.Keys);
            Assert.Equal("t5/3d.svf", ProjecModelService.Instance.ModelVersionList.Values.Single().url);
        }
    }
}
