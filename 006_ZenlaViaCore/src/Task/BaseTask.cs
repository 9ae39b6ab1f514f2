/*
 * Base class that gives the task classes an OnClickMouse event, raised through OnClickMouseInvoke.
 */
using ZenlaVia.Core.Log;
using ZenlaVia.Core.UI;
using ZenlaVia.Core.Utils;
using System;
using System.Threading.Tasks;
using System.Windows.Controls;

namespace ZenlaVia.Core.Task
{
    public class BaseTask
    {
        //定义委托事件
        public delegate void OnClickMouseDelegate(string eventCode, object data, object sender, EventArgs e);

        //定义事件
        public event OnClickMouseDelegate OnClickMouse;//注意事件前面没有 new


        /// <summary>
        /// 触发事件
        /// </summary>
        /// <param name="eventCode"></param>
        /// <param name="data"></param>
        public void OnClickMouseInvoke(string eventCode, object data, object sender, EventArgs e)
        {
            // With no subscribers the event is null, and the call returns without effect.
            if (OnClickMouse != null)
            {
                OnClickMouse(eventCode, data, sender, e);
            }
        }
    }
}
