/*
 * Static helpers for HTTP work: reading fields from an incoming ASP.NET request, downloading a
 * file with resume support, filtering text against a fixed list of substrings, and sending
 * outgoing GET, form POST and multipart POST requests through HttpWebRequest. Dictionary
 * parameters are first flattened by ParseParametersToString, which URL-encodes each value as
 * UTF-8. HttpGet and HttpPost build their request, pass it through AppendProxy, and read the whole
 * response body into a string. AppendProxy reads the shared AppData.ProxySetInfo settings.
 * HttpPostData builds the multipart body in memory and sends it without calling AppendProxy.
 */
using System;
using System.Collections.Generic;

using System.Linq;
using System.Web;
using System.Net;
using System.IO;

using System.Collections.Specialized;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Log;

namespace ZenlaVia.Core.Utils
{
    public class HttpUtil
    {
        /// <summary>
        /// XssFilterParameter applies these substrings in array order. Matching is ordinal and
        /// case-sensitive. Order matters: for "&lt;script&gt;", "script" is replaced first, giving
        /// "&lt;_&gt;", and then "&lt;" and "&gt;" turn it into "___".
        /// </summary>
        static string[] XSS_FILTER_TEMPLATE = new string[]{"script","mid","master","truncate","insert",
            "select","delete","update","declare","iframe","'","onreadystatechange","alert","atestu",
            "xss",";","'","\"","<",">","(",")",",","\\","svg","confirm","prompt","onload","onmouseover","onfocus","onerror"};
        public static string getBaseUrl(HttpRequest request)
        {
            return request.Url.AbsoluteUri.Substring(0, request.Url.AbsoluteUri.IndexOf(request.RawUrl));
        }
        /// <summary>
        /// 判断Get请求
        /// </summary>
        /// <param name="request"></param>
        /// <returns></returns>
        public static bool isRequestTypeGet(HttpRequest request)
        {
            return request.RequestType == "GET";
        }
        /// <summary>
        /// 判断Post请求
        /// </summary>
        /// <param name="request"></param>
        /// <returns></returns>
        public static bool isRequestTypePost(HttpRequest request)
        {
            return request.RequestType == "POST";
        }
        /// <summary>
        /// 获取请求的键值对数据
        /// </summary>
        /// <param name="request"></param>
        /// <param name="fromGet">是否包括get键值对</param>
        /// <param name="fromPost">是否包括post键值对</param>
        /// <param name="filterByFormKeyPre">是否过滤掉不包含前缀_DTA_的字段</param>
        /// <returns></returns>
        public static Dictionary<string, string> getRequestDatas(HttpRequest request, bool fromGet, bool fromPost, bool filterByFormKeyPre)
        {
            // request.Params combines query string, form, cookie and server variables. For a key
            // that appears more than once, Get returns the values joined by commas. The form pass
            // below then overwrites keys that also appear in Form.
            Dictionary<string, string> datas = new Dictionary<string, string>();
            foreach (string key in request.Params.Keys)
            {
                // When filterByFormKeyPre is false, every key passes. When it is true, only keys
                // starting with "_DTA_" or "person[" are kept, so a key such as "__VIEWSTATE" is
                // dropped.
                if (!filterByFormKeyPre || (filterByFormKeyPre && (key.StartsWith("_DTA_") || key.StartsWith("person["))))
                {
                    // Removing and then adding makes the later value win without Add throwing on a
                    // duplicate key.
                    if (datas.ContainsKey(key))
                    {
                        datas.Remove(key);
                    }
                    datas.Add(key, request.Params.Get(key));
                }
            }
            // A flag only takes effect when the request really uses that verb. Because of the
            // else-if, at most one form pass runs. Both passes read request.Form.
            if (fromGet && request.RequestType == "GET")
            {
                foreach (string key in request.Form.Keys)
                {
                    if (!filterByFormKeyPre || (filterByFormKeyPre && (key.StartsWith("_DTA_") || key.StartsWith("person["))))
                    {
                        if (datas.ContainsKey(key))
                        {
                            datas.Remove(key);
                        }
                        datas.Add(key, request.Form.Get(key));
                    }
                }
            }
            else if (fromPost && request.RequestType == "POST")
            {
                foreach (string key in request.Form.Keys)
                {
                    if (!filterByFormKeyPre || (filterByFormKeyPre && (key.StartsWith("_DTA_") || key.StartsWith("person["))))
                    {
                        if (datas.ContainsKey(key))
                        {
                            datas.Remove(key);
                        }
                        datas.Add(key, request.Form.Get(key));
                    }
                }
            }
            return datas;
        }


        /// <summary>  
        /// 获得当前访问文件名  
        /// </summary>  
        /// <returns></returns>  
        public static string getRequestFileName(HttpRequest request)
        {
            // Returns only the last segment of the physical path, so "D:\site\pages\list.aspx"
            // gives "list.aspx".
            return System.IO.Path.GetFileName(request.PhysicalPath);
        }
        /// <summary>
        /// 断点续传HTTP文件下载
        /// </summary>
        /// <param name="downloadUrl">文件HTTP下载地址</param>
        /// <param name="saveFile">文件保存路径</param>
        /// <param name="needLog">是否记录日志（有些下载中断时有些情况下是正常的、不需要记录）</param>
        /// <returns></returns>
        public static bool DownloadFile(string downloadUrl, string saveFile,bool needLog)
        {
            // This stays false unless the copy finishes, or the catch block sees a 416 response.
            bool bRet = false;
            long lStartPos = 0;

            FileStream fs = null;
            try
            {
                // An existing file means the download resumes. Its current length becomes the
                // offset to request from.
                if (File.Exists(saveFile))
                {
                    fs = File.OpenWrite(saveFile);
                    lStartPos = fs.Length;
                    // The stream opens at position 0, so seeking lStartPos from Current moves to
                    // the end. With 10,000 bytes already on disk, new bytes are appended from
                    // offset 10,000.
                    fs.Seek(lStartPos, SeekOrigin.Current);
                }
                else
                {
                    FileAccessHelper.CreateFileDirectory(saveFile);
                    fs = new FileStream(saveFile, FileMode.Create);
                    lStartPos = 0;
                }

                HttpWebRequest myRequest = (HttpWebRequest)HttpWebRequest.Create(downloadUrl);
                // A Range header of the form "bytes=N-" is sent only when resuming. A fresh file
                // asks for the whole body.
                if (lStartPos > 0)
                    myRequest.AddRange(lStartPos);

                HttpWebResponse myResponse = (HttpWebResponse)myRequest.GetResponse();
                // If the server ignores the range and answers with anything other than 206, the
                // full body follows. The file is truncated and rewound so the old bytes are not
                // kept in front of a second full copy.
                if (lStartPos > 0 && myResponse.StatusCode != HttpStatusCode.PartialContent)
                {
                    fs.SetLength(0);
                    fs.Seek(0, SeekOrigin.Begin);
                }
                Stream ns = myResponse.GetResponseStream();
                byte[] nbytes = new byte[512];
                int nReadSize = 0;
                // Copies 512 bytes at a time until Read returns 0 at the end of the response.
                nReadSize = ns.Read(nbytes, 0, 512);
                while (nReadSize > 0)
                {
                    fs.Write(nbytes, 0, nReadSize);
                    nReadSize = ns.Read(nbytes, 0, 512);
                }
                fs.Close();
                ns.Close();

                bRet = true;
            }
            catch (Exception ex)
            {
                // Closing the stream here keeps the bytes already written on disk, so a later call
                // resumes from that length.
                if (fs != null)
                    fs.Close();
                // 416: the range starts at the end, the file was already whole
                WebResponse errorResponse = (ex as WebException)?.Response;
                // Only a WebException that carries a 416 response counts as success. Timeouts, IO
                // errors and other status codes give false.
                bRet = (errorResponse as HttpWebResponse)?.StatusCode == HttpStatusCode.RequestedRangeNotSatisfiable;
                if (errorResponse != null)
                    errorResponse.Close();
                // The logged message is the URL with the exception text appended directly after
                // it, with no separator.
                if (needLog)
                    LogService.Log(downloadUrl+ex.Message, ex.StackTrace);
            }
            return bRet;
        }


        public static string XssFilterParameter(string para)
        {
            // Null and empty input are returned unchanged.
            if (string.IsNullOrEmpty(para))
                return para;
            // Each entry is replaced by "_" in turn; the Contains check only skips entries that
            // are absent. For example, "a'b;c" becomes "a_b_c". Since "_" is not in the list, a
            // replacement never creates a new match.
            foreach (var item in XSS_FILTER_TEMPLATE)
            {
                if (para.Contains(item))
                    para = para.Replace(item, "_");
            }
            return para;
        }

        #region httpRequest
        
        /// <summary>
        /// 将请求参数按格式A=A&B=B这样拼接字符串
        /// </summary>
        /// <param name="parameters"></param>
        /// <returns></returns>
        public static string ParseParametersToString(Dictionary<string, string> parameters)
        {
            // Null or empty input gives "". Otherwise every pair is prefixed with "&", so the
            // result starts with "&".
            if (parameters == null || parameters.Count < 1) return string.Empty;
            string res = string.Empty;
            foreach (string key in parameters.Keys)
            {
                string value = parameters[key];
                // Only values are encoded, not keys. For example, {a:"1", b:"x y"} gives
                // "&a=1&b=x+y", in the dictionary's enumeration order.
                res += "&" + key + "=" + UrlEncode(value);
            }

            return res;
        }

        /// <summary>
        /// A query-string value, UTF-8 URL-encoded; null stays null.
        /// </summary>
        public static string UrlEncode(string value)
        {
            // HttpUtility writes a space as "+" and encodes other reserved characters as %xx
            // escapes of their UTF-8 bytes, using lowercase hex.
            return HttpUtility.UrlEncode(value, System.Text.Encoding.UTF8);
        }

        

        public static HttpWebRequest AppendProxy(HttpWebRequest webRequest)
        {
            // With no proxy settings, or a Kind other than "2" or "3", the request is returned
            // untouched. Both branches use the system default proxy. Kind "2" sends the current
            // Windows user's credentials to the server and the proxy. Kind "3" sends the stored
            // user name, password and domain instead. The same instance is modified and returned.
            if (AppData.ProxySetInfo != null)
            {
                if (AppData.ProxySetInfo.Kind == "2")
                {
                    webRequest.Proxy = WebRequest.DefaultWebProxy;//设置代理服务器
                    webRequest.Credentials = CredentialCache.DefaultCredentials;
                    webRequest.Proxy.Credentials = CredentialCache.DefaultCredentials;//设置证书
                }
                else if (AppData.ProxySetInfo.Kind == "3")
                {
                    webRequest.Proxy = WebRequest.DefaultWebProxy;//设置代理服务器
                    webRequest.Credentials = new NetworkCredential(AppData.ProxySetInfo.UserName, AppData.ProxySetInfo.Password, AppData.ProxySetInfo.Domain);
                    webRequest.Proxy.Credentials = new NetworkCredential(AppData.ProxySetInfo.UserName, AppData.ProxySetInfo.Password, AppData.ProxySetInfo.Domain);//设置证书
                }
            }
            return webRequest;
        }
        /// <summary>
        /// Http(GET)请求
        /// </summary>
        /// <param name="url">http地址</param>
        /// <param name="parameters">参数列表</param>
        /// <returns></returns>
        public static string HttpGet(string url, Dictionary<string, string> parameters)
        {
            // Dictionary values are flattened into the "&k=v" form before the string overload
            // runs.
            return HttpGet(url, ParseParametersToString(parameters));
        }

        /// <summary>
        /// Http(GET)请求
        /// </summary>
        /// <param name="url">http地址</param>
        /// <param name="postDataStr">参数列表</param>
        /// <returns></returns>
        public static string HttpGet(string url, string postDataStr)
        {
            string str = url + '?' + postDataStr;
            // The full URL, including every query value, is written to the daily log.
            LogService.LogDay("HTTP请求GET:" + str);

            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url + (postDataStr == "" ? "" : "?") + postDataStr);
            request.Method = "GET";
            request.ContentType = "text/html;charset=UTF-8";

            request = AppendProxy(request);

            // GetResponse throws WebException for error status codes. Nothing here catches it, so
            // the caller receives the exception rather than an error body.
            HttpWebResponse response = (HttpWebResponse)request.GetResponse();
            Stream myResponseStream = response.GetResponseStream();
            // The body is decoded as UTF-8, whatever charset the response declares.
            StreamReader myStreamReader = new StreamReader(myResponseStream, System.Text.Encoding.UTF8);
            string retString = myStreamReader.ReadToEnd();
            myStreamReader.Close();
            myResponseStream.Close();

            return retString;
        }

        /// <summary>
        /// Http(POST)请求
        /// </summary>
        /// <param name="url">请求的URL</param>
        /// <param name="parameters">请求参数</param>
        /// <returns></returns>
        public static string HttpPost(string url, Dictionary<string, string> parameters)
        {
            return HttpPost(url, ParseParametersToString(parameters));
        }

        /// <summary>
        /// Http(POST)请求
        /// </summary>
        /// <param name="url">请求的URL</param>
        /// <param name="postDataStr">请求参数</param>
        /// <returns></returns>
        public static string HttpPost(string url, string postDataStr)
        {
            string str = url + '?' + postDataStr;
            // The log line joins the URL and the form body with "?", even though the body is sent
            // separately.
            LogService.LogDay("HTTP请求POST:" + str);

            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = "POST";
            request.ContentType = "application/x-www-form-urlencoded;charset=UTF-8";
            request = AppendProxy(request);

            // ContentLength must equal the UTF-8 byte count that is written, not the character
            // count. Otherwise the request fails when the body is written or sent.
            byte[] postData = System.Text.Encoding.UTF8.GetBytes(postDataStr);
            request.ContentLength = System.Text.Encoding.UTF8.GetBytes(postDataStr).Length;
            // Disposing the request stream finishes the body before GetResponse is called.
            using (Stream reqStream = request.GetRequestStream())
            {
                reqStream.Write(postData, 0, postData.Length);
            }

            HttpWebResponse response = (HttpWebResponse)request.GetResponse();
            // ContentEncoding is the response's Content-Encoding header. An absent or empty header
            // falls back to UTF-8. A non-empty value must be a name Encoding.GetEncoding accepts,
            // or it throws ArgumentException.
            string encoding = response.ContentEncoding;
            if (encoding == null || encoding.Length < 1)
            {
                encoding = "UTF-8"; //默认编码
            }
            StreamReader readStream = new StreamReader(response.GetResponseStream(), System.Text.Encoding.GetEncoding(encoding));
            string retString = readStream.ReadToEnd();
            readStream.Close();

            return retString;
        }

        
        public static string HttpPostData(string url, Dictionary<string, string> stringDict, int timeOut = 30000, string fileKeyName = null, string filePath = null)
        {
            // The dictionary is copied into a NameValueCollection. A null dictionary becomes an
            // empty collection, so the overload below always receives a non-null collection. The
            // default timeout is 30000 ms, that is 30 seconds.
            NameValueCollection formItem = new NameValueCollection();
            if (stringDict != null)
            {
                foreach (string key in stringDict.Keys)
                {
                    formItem.Add(key, stringDict[key]);
                }
            }
            return HttpPostData(url, formItem, timeOut, fileKeyName, filePath);

        }
        /// <summary>
        /// 处理Http POST请求，带有文件上传
        /// </summary>
        /// <param name="url"></param>
        /// <param name="stringDict"></param>
        /// <param name="timeOut"></param>
        /// <param name="fileKeyName"></param>
        /// <param name="filePath"></param>
        /// <returns></returns>
        public static string HttpPostData(string url, NameValueCollection stringDict, int timeOut = 30000, string fileKeyName = null, string filePath = null)
        {
            // The whole multipart body is assembled in memory first, so ContentLength can be set
            // before the request stream is opened.
            string responseContent;
            var memStream = new MemoryStream();
            var webRequest = (HttpWebRequest)WebRequest.Create(url);
            // Each call gets a new boundary: a fixed run of dashes followed by DateTime.Now.Ticks
            // in lowercase hex.
            var boundary = "---------------" + DateTime.Now.Ticks.ToString("x");
            var beginBoundary = System.Text.Encoding.ASCII.GetBytes("--" + boundary + "\r\n");
            // The file is opened whenever filePath is non-empty. It is closed only at the end,
            // after the response has been read.
            var fs = !string.IsNullOrEmpty(filePath) ? new FileStream(filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read) : null;
            var endBoundary = System.Text.Encoding.ASCII.GetBytes("--" + boundary + "--\r\n");


            webRequest.Method = "POST";
            webRequest.Timeout = timeOut;
            webRequest.ContentType = "multipart/form-data; boundary=" + boundary;

            //传文件
            if (!string.IsNullOrEmpty(fileKeyName) && !string.IsNullOrEmpty(filePath))
            {
                // The full filePath is sent as the filename, and the part header is encoded as
                // UTF-8.
                var formdataTemplate = string.Format("Content-Disposition: form-data; name=\"{0}\"; filename=\"{1}\"\r\nContent-Type: application/octet-stream\r\n\r\n", fileKeyName, filePath);
                var formdataBytes = System.Text.Encoding.UTF8.GetBytes(formdataTemplate);

                memStream.Write(beginBoundary, 0, beginBoundary.Length);
                memStream.Write(formdataBytes, 0, formdataBytes.Length);
                var buffer = new byte[1024];
                int bytesRead = 0;
                // File bytes are copied 1024 at a time directly after the part header.
                while ((bytesRead = fs.Read(buffer, 0, buffer.Length)) != 0)
                {
                    memStream.Write(buffer, 0, bytesRead);
                }
                // With no text parts, the CRLF that ends the file bytes is written here.
                if (stringDict.Count == 0)
                {
                    var fileEndBytes = System.Text.Encoding.ASCII.GetBytes("\r\n");
                    memStream.Write(fileEndBytes, 0, fileEndBytes.Length);
                }
            }

            // Each text part begins with a CRLF, which also ends the previous part's data. With no
            // file and {a:"1"}, the body is "\r\n--B\r\nContent-Disposition: form-data;
            // name=\"a\"\r\n\r\n1\r\n--B--\r\n", and the leading CRLF counts as the multipart
            // preamble.
            string stringKeyHeader = "\r\n--" + boundary + "\r\nContent-Disposition: form-data; name=\"{0}\"\r\n\r\n{1}\r\n";

            // Enumerating a NameValueCollection yields its keys, and the indexer joins repeated
            // values with commas. A key added with "x" and "y" becomes one part containing "x,y".
            foreach (byte[] formitem in stringDict.Cast<string>().Select(key => string.Format(stringKeyHeader, key, stringDict[key])).Select(formitem => System.Text.Encoding.UTF8.GetBytes(formitem)))
            {
                memStream.Write(formitem, 0, formitem.Length);
            }

            // The closing delimiter has no leading CRLF; it relies on the preceding text part
            // ending with "\r\n", or on the CRLF written after a file part with no text parts.
            memStream.Write(endBoundary, 0, endBoundary.Length);
            // HttpWebRequest needs ContentLength set before GetRequestStream is called, so the
            // finished buffer's length is used here.
            webRequest.ContentLength = memStream.Length;

            var requestStream = webRequest.GetRequestStream();

            // Writing left the position at the end, so it is rewound to copy the whole buffer out
            // in a single Read.
            memStream.Position = 0;
            var tempBuffer = new byte[memStream.Length];
            memStream.Read(tempBuffer, 0, tempBuffer.Length);
            memStream.Close();

            requestStream.Write(tempBuffer, 0, tempBuffer.Length);
            requestStream.Close();

            var httpWebResponse = (HttpWebResponse)webRequest.GetResponse();

            // The response is decoded as UTF-8, whatever charset it declares.
            using (var httpStreamReader = new System.IO.StreamReader(httpWebResponse.GetResponseStream(), System.Text.Encoding.GetEncoding("utf-8")))
            {
                responseContent = httpStreamReader.ReadToEnd();
            }

            if (fs != null) fs.Close();
            httpWebResponse.Close();
            webRequest.Abort();

            return responseContent;
        }

        /// <summary>
        /// Console entry point that sends one GET through HttpGet and prints the response body.
        /// ReadLine keeps the window open until Enter is pressed.
        /// </summary>
        static void Main(string[] args)
        {
            string url = "http://login.example/LoginHandler.aspx";
            string postData = "UserName=admin&Password=PASSWORD_PLACEHOLDER";
            string ret = HttpGet(url, postData);
            Console.WriteLine(ret);
            Console.ReadLine();
        }
        #endregion

    }
}
