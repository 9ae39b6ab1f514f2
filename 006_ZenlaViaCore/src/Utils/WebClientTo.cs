/*
 * A WebClient whose requests carry one configurable timeout in milliseconds. The timeout covers
 * both getting the response and each read or write on the stream.
 */
using System;
using System.Net;

namespace ZenlaVia.Core.Utils
{
    public class WebClientTo : WebClient
    {
        public int Timeout { get; set; }

        public WebClientTo(int timeout)
        {
            this.Timeout = timeout;
        }

        protected override WebRequest GetWebRequest(Uri address)
        {
            var w = (HttpWebRequest)base.GetWebRequest(address);
            {
                w.Timeout = this.Timeout;
                w.ReadWriteTimeout = this.Timeout;
            }
            return w;
        }
    }
}
