/*
 * Pairs a request address with its method text; both are settable strings, set together by the
 * two-argument constructor.
 */
namespace ZenlaVia.Core.Api
{
    public class ApiUrlMethod
    {
        public string Url { get; set; }

        public string Method { get; set; }

        public ApiUrlMethod() { }

        public ApiUrlMethod(string url, string method)
        {
            this.Url = url;
            this.Method = method;
        }
    }
}
