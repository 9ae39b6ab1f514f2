using System.Collections.Generic;
using Xunit;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Task;

namespace ZenlaVia.Core.Tests.Jobs2
{
    public class RelayJobTests
    {
        [Fact]
        public void Statistics_language_and_bus_events_reach_their_listeners()
        {
            var seen = new List<string>();
            BaseService.OnClickMouseDelegate listen = (code, data, sender, e) => seen.Add(code + (data == null ? "" : " " + data));
            TongjiService.Instance.OnClickMouse += listen;
            LanguageService.Instance.OnClickMouse += listen;
            EventBusService.Instance.OnClickMouse += listen;
            try
            {
                TongjiTask.Instance.StartTask();
                TongjiTask.Instance.StopTask();
                LanguageService.Instance.OnClickMouseInvoke("command_change_lang", "en-US");
                EventBusService.Instance.OnClickMouseInvoke("move_model_start");
            }
            finally
            {
                TongjiService.Instance.OnClickMouse -= listen;
                LanguageService.Instance.OnClickMouse -= listen;
                EventBusService.Instance.OnClickMouse -= listen;
            }

            Assert.Equal(new[] { "tongji_start", "tongji_stop", "command_change_lang en-US", "move_model_start" }, seen);
        }
    }
}
