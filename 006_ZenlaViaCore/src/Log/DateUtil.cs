using System;

namespace ZenlaVia.Core.Log
{
    public class DateUtil
    {
        /// <summary>
        /// Year and month of today, e.g. "202412": the sub-folder new models are filed under.
        /// </summary>
        public static string CurrentYearMonth()
        {
            return DateTime.Now.ToString("yyyyMM");
        }
    }
}
