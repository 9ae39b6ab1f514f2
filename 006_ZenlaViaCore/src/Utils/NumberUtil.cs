/*
 * Parses text into int or decimal using the current culture. Null, empty, out-of-range or
 * malformed text returns 0 or the caller's default. For example, "12.5" gives 0 from TryParseInt,
 * but 12.5 from TryParseDecimal under a culture that uses "." as the decimal separator.
 */
using System;

namespace ZenlaVia.Core.Utils
{
    public class NumberUtil
    {
        public static int TryParseInt(string s)
        {
            int result;
            return Int32.TryParse(s, out result) ? result : 0;
        }
        public static int TryParseInt(string s, int defalutValue)
        {
            int result;
            return Int32.TryParse(s, out result) ? result : defalutValue;
        }

        public static decimal TryParseDecimal(string s)
        {
            decimal result;
            return System.Decimal.TryParse(s, out result) ? result : 0;
        }


        public static decimal TryParseDecimal(string s, decimal defalutValue)
        {
            decimal result;
            return System.Decimal.TryParse(s, out result) ? result : defalutValue;
        }
    }
}
