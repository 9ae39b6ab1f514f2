/*
 * Parses the body of a POST received by an HttpListener into a name-to-value dictionary. The whole
 * body is read as text in the request's encoding, then split either by the multipart boundary or
 * by '&' and '='. A later field with the same name overwrites an earlier one, and a request
 * without a body yields an empty dictionary.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Web;

namespace ZenlaVia.Core.Model.Extract
{
    /// <summary>
    /// 读取本地HTTP服务收到的POST表单（application/x-www-form-urlencoded 或 multipart/form-data）
    /// </summary>
    public class HttpListenerPostParaHelper
    {
        private readonly HttpListenerContext context;

        public HttpListenerPostParaHelper(HttpListenerContext context)
        {
            this.context = context;
        }

        /// <summary>
        /// 表单字段；rawValues 为 false 时对 urlencoded 的值解码
        /// </summary>
        public Dictionary<string, string> GetHttpListenerPostValue2(bool rawValues)
        {
            var result = new Dictionary<string, string>();
            var request = context.Request;
            if (!request.HasEntityBody)
                return result;
            Encoding encoding = request.ContentEncoding ?? Encoding.UTF8;
            string body;
            // Disposing the reader closes the request's input stream, so the fields can be read
            // only once per request.
            using (var reader = new StreamReader(request.InputStream, encoding))
                body = reader.ReadToEnd();

            string contentType = request.ContentType ?? string.Empty;
            int b = contentType.IndexOf("boundary=", StringComparison.OrdinalIgnoreCase);
            if (contentType.StartsWith("multipart/form-data", StringComparison.OrdinalIgnoreCase) && b >= 0)
            {
                // Boundary lines in the body are the header's boundary prefixed with "--";
                // surrounding quotes are stripped.
                string boundary = "--" + contentType.Substring(b + "boundary=".Length).Trim('"');
                foreach (var part in body.Split(new[] { boundary }, StringSplitOptions.RemoveEmptyEntries))
                {
                    int headerEnd = part.IndexOf("\r\n\r\n", StringComparison.Ordinal);
                    int n = part.IndexOf("name=\"", StringComparison.Ordinal);
                    // Parts lacking a blank line after their headers, or a name=" inside those
                    // headers, are skipped, which drops the preamble and the closing "--" piece.
                    if (headerEnd < 0 || n < 0 || n > headerEnd)
                        continue;
                    n += "name=\"".Length;
                    string name = part.Substring(n, part.IndexOf('"', n) - n);
                    // The value runs from after the blank line up to the next boundary, with the
                    // CRLF before that boundary trimmed; file parts are read the same way, as
                    // text.
                    string value = part.Substring(headerEnd + 4);
                    result[name] = value.EndsWith("\r\n") ? value.Substring(0, value.Length - 2) : value;
                }
            }
            else
            {
                foreach (var pair in body.Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    int eq = pair.IndexOf('=');
                    string name = eq < 0 ? pair : pair.Substring(0, eq);
                    string value = eq < 0 ? string.Empty : pair.Substring(eq + 1);
                    // With rawValues false both name and value are decoded, so "a%20b=1+2" becomes
                    // name "a b" and value "1 2"; a pair without '=' maps to an empty value.
                    result[rawValues ? name : HttpUtility.UrlDecode(name, encoding)] = rawValues ? value : HttpUtility.UrlDecode(value, encoding);
                }
            }
            return result;
        }
    }
}
