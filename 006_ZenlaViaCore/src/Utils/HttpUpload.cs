/*
 * Builds a multipart/form-data request body in memory and posts it. Each SetFieldValue call queues
 * a closure that writes one part once it is given the stream and the boundary, so the boundary is
 * chosen only when Upload runs and parts go out in the order they were added. Upload writes every
 * part, then the closing boundary, sets the length from the buffered body, and returns the
 * server's text along with whether the status was 200.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

namespace ZenlaVia.Core.Utils
{
    /// <summary>
    /// A multipart/form-data POST: fields and files set one by one, then sent to a url.
    /// </summary>
    public class HttpUpload
    {
        /// <summary>
        /// The writers are deferred and kept after sending, so a second Upload call sends every
        /// queued part again under a new boundary.
        /// </summary>
        private readonly List<Action<Stream, string>> parts = new List<Action<Stream, string>>();

        public void SetFieldValue(string name, string value)
        {
            parts.Add((stream, boundary) => Write(stream,
                "--" + boundary + "\r\nContent-Disposition: form-data; name=\"" + name + "\"\r\n\r\n" + value + "\r\n"));
        }

        public void SetFieldValue(string name, string fileName, string contentType, byte[] data)
        {
            parts.Add((stream, boundary) =>
            {
                Write(stream, "--" + boundary + "\r\nContent-Disposition: form-data; name=\"" + name + "\"; filename=\"" + fileName
                    + "\"\r\nContent-Type: " + contentType + "\r\n\r\n");
                // The file bytes go out raw, without text encoding; a null data array throws only
                // when Upload runs, not when the part is queued.
                stream.Write(data, 0, data.Length);
                Write(stream, "\r\n");
            });
        }

        /// <summary>
        /// Posts the form; response is the body the server sent back.
        /// </summary>
        public bool Upload(string url, out string response)
        {
            string boundary = "----" + DateTime.Now.Ticks.ToString("x");
            var request = (HttpWebRequest)WebRequest.Create(url);
            HttpUtil.AppendProxy(request);
            request.Method = "POST";
            request.ContentType = "multipart/form-data; boundary=" + boundary;
            using (var body = new MemoryStream())
            {
                foreach (var part in parts)
                    part(body, boundary);
                // The closing delimiter is the boundary with a trailing "--", which marks the end
                // of the form.
                Write(body, "--" + boundary + "--\r\n");
                // The whole body is buffered first, so its exact length is known before the
                // request stream is opened.
                request.ContentLength = body.Length;
                using (var stream = request.GetRequestStream())
                    body.WriteTo(stream);
            }
            using (var webResponse = (HttpWebResponse)request.GetResponse())
            using (var reader = new StreamReader(webResponse.GetResponseStream(), Encoding.UTF8))
            {
                response = reader.ReadToEnd();
                // Error statuses make GetResponse throw a WebException, so false here comes only
                // from a non-error status other than 200.
                return webResponse.StatusCode == HttpStatusCode.OK;
            }
        }

        private static void Write(Stream stream, string text)
        {
            byte[] bytes = Encoding.UTF8.GetBytes(text);
            stream.Write(bytes, 0, bytes.Length);
        }
    }
}
