/*
 * Starts and at once stops TongjiTask and checks that TongjiService raises exactly tongji_start
 * then tongji_stop to a listener attached for the test and detached in finally.
 */
using System.Collections.Generic;
using Xunit;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Task;

namespace ZenlaVia.Core.Tests.Jobs
{
    public class RelayJobTests
    {
        [Fact]
        public void Statistics_start_and_stop_reach_their_listeners()
        {
            var seen = new List<string>();
            BaseService.OnClickMouseDelegate listen = (code, data, sender, e) => seen.Add(code);
            TongjiService.Instance.OnClickMouse += listen;
            try
            {
                TongjiTask.Instance.StartTask();
                TongjiTask.Instance.StopTask();
            }
            finally
            {
                TongjiService.Instance.OnClickMouse -= listen;
            }

            Assert.Equal(new[] { "tongji_start", "tongji_stop" }, seen);
        }
    }
}
