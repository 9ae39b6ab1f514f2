/*
 * Logs in against the stub server for both API kinds. Login uses CloudBdipApi when
 * AppData.IsApiKind2Cloud holds after JobsFixture.Start, else BdipApi, and passes the client
 * number and app version from AppData. A wrong password must give a failed result whose data
 * deserializes to null. The seeded password must give a user with the expected loginid and a
 * positive id.
 */
using Xunit;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests.Jobs
{
    [Collection("Jobs")]
    public class LoginJobTests
    {
        readonly JobsFixture server;
        public LoginJobTests(JobsFixture server) { this.server = server; }

        static ResultEntity Login(string loginid, string password) => AppData.IsApiKind2Cloud
            ? CloudBdipApi.Login(loginid, password, AppData.ClientNo, "os", "pc", AppData.AppVersion)
            : BdipApi.Login(loginid, password, AppData.ClientNo, "os", "pc", AppData.AppVersion);

        [Theory]
        [InlineData("1")]
        [InlineData("2")]
        public void Login_by_ApiKind_gives_the_user_and_refuses_a_wrong_password(string apiKind)
        {
            server.Start(apiKind);

            ResultEntity wrong = Login("alice", "nope");
            Assert.False(wrong.ReadIsOk());
            Assert.Null(JsonHelper.Deserialize<UserDto>(wrong.data));

            ResultEntity ok = Login("alice", "secret");
            Assert.True(ok.ReadIsOk());
            UserDto user = JsonHelper.Deserialize<UserDto>(ok.data);
            Assert.Equal("alice", user.loginid);
            Assert.True(user.id > 0);
        }
    }
}
