/*
 * A COM-visible object whose public methods script can call. extractModel keeps the given dbids in
 * Dbids and raises the extract_model_init_start event with them through EventBusService.
 */
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Service.cef
{
    /// <summary>
    /// JS可以调用这个类中的所有公开的方法
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class CallbackObjectForJs
    {

        /// <summary>
        /// 构件数据库编号,逗号分隔
        /// </summary>
        public string Dbids { get; set; }


        public void extractModel(string dbids) {

            this.Dbids = dbids;
            EventBusService.Instance.OnClickMouseInvoke("extract_model_init_start", dbids, null, null);
        }


    }
}
