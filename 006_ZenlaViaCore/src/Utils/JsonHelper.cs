/*
 * Converts between objects and JSON text. ConvertToJson uses JavaScriptSerializer, and Serialize
 * uses Json.NET with a fixed date format. Deserialize parses with Json.NET. DeserializeList takes
 * a JArray, turns each element back into text and runs it through Deserialize. The deserializing
 * methods return null or default values instead of throwing on missing or unparsable input.
 */
using System.Collections.Generic;
using ZenlaVia.Core.Log;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;

namespace ZenlaVia.Core.Utils
{
    public class JsonHelper
    {
        public static string ConvertToJson(object obj)
        {
            // Null becomes an empty string, not the JSON literal null.
            if (obj == null)
                return string.Empty;
            System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            return serializer.Serialize(obj);
        }
        /// <summary>
        /// 把对象序列化JSON字符串
        /// </summary>
        /// <param name="o">对象</param>
        /// <returns>JSON格式的字符串</returns>
        public static string Serialize(object o)
        {
            if (o == null)
            {
                // Null becomes the two-character JSON string literal "", unlike ConvertToJson,
                // which returns empty text.
                return "\"\"";
            }

            IsoDateTimeConverter dt = new IsoDateTimeConverter();
            // DateTime values are written as four-digit year, month and day, a space, then 24-hour
            // time to the second, with no fraction or time zone.
            dt.DateTimeFormat = "yyyy-MM-dd HH:mm:ss";
            return JsonConvert.SerializeObject(o, dt);
        }

        /// <summary>  
        /// 把Json字符串解析成对应的对象  
        /// </summary>  
        public static T Deserialize<T>(object s)
        {
            // The input is parsed through ToString(), so a JToken or any object whose text is JSON
            // can be passed. Null, or text that is empty, gives default(T).
            if (s == null || string.IsNullOrEmpty(s.ToString()))
            {
                return default(T);
            }
            try
            {
                return JsonConvert.DeserializeObject<T>(s.ToString());
            }
            catch (System.Exception ex)
            {
                // Parse errors are logged with the stack trace only. A bad string and a JSON null
                // give the same default(T).
                LogService.Log(ex.StackTrace);
                return default(T);
            }
        }

        /// <summary>
        /// 解析json对象获取List
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="s"></param>
        /// <returns></returns>
        public static List<T> DeserializeList<T>(object s)
        {
            if (s == null)
                return null;

            List<T> retList = null;
            // Only a JArray produces a list. Any other object, including a JSON string, returns
            // null, and an empty JArray gives an empty list.
            JArray array = s as JArray;

            if (array != null)
            {
                retList = new List<T>();
                foreach (var item in array)
                {
                    string strItem = item.ToString();
                    T model = Deserialize<T>(strItem);
                    // Elements that come back null, such as bad JSON or a JSON null, are dropped,
                    // so the list can be shorter than the array. For value types, default(T) is
                    // never null, so a 0 result is kept.
                    if (model != null)
                    {
                        retList.Add(model);
                    }
                }
            }
            return retList;
        }
    }
}
