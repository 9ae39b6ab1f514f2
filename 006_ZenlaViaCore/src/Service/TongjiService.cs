/*
 * Exposes a lazily created shared TongjiService whose two methods only raise the events
 * "tongji_start" and "tongji_stop" through the inherited OnClickMouseInvoke, passing no value
 * beyond the event key.
 */
using Obmevan.Libs.License;
using Obmevan.Libs.License.Types;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Service
{
    public class TongjiService: BaseService
    {
        private static TongjiService instance;
        public static TongjiService Instance
        {
            get
            {
                if (instance == null) instance = new TongjiService();
                return instance;
            }
        }

        public void StartTongji()
        {
            Instance.OnClickMouseInvoke("tongji_start");
        }

        public void StopTongji()
        {
            Instance.OnClickMouseInvoke("tongji_stop");
        }
    }
}
