using System.Collections.Generic;
using System.Configuration;
using System.Reflection;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests.Jobs
{
    /// <summary>
    /// Under the test host on Mono, the first URL-encoding of a "/" in a request (HttpUtil → HttpUtility) loads System.Web's
    /// configuration, which takes ConfigurationManager over: from then on AppSettings is empty (the RSA key pair, the
    /// version file...). Keep() lets that happen once and puts the previous configuration back.
    /// </summary>
    public static class MonoConfig
    {
        static MonoConfig()
        {
            FieldInfo system = typeof(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic | BindingFlags.Static);
            object kept = system?.GetValue(null);
            HttpUtil.ParseParametersToString(new Dictionary<string, string> { ["path"] = "/" });
            system?.SetValue(null, kept);
        }

        public static void Keep() { }
    }
}
