/*
 * Holds one platform's server addresses, local ports and paths, and app identity. It derives the
 * origin of the platform's web pages from whichever server URL the API kind selects.
 */
using System;

namespace ZenlaVia.Core.Model.Conf
{
    /// <summary>
    /// 一个平台（BdipCode）的配置，保存为 Conf\{BdipCode}.conf
    /// </summary>
    public class ConfigurationItemEntity
    {
        public string ApiKind { get; set; }
        public string BdipCode { get; set; }
        public string BdipName { get; set; }
        public string BdipModelServerUrl { get; set; }
        public string BdipServerUrl { get; set; }
        public string BdipCloudServerUrl { get; set; }
        public string LocalModelPath { get; set; }
        public string LocalModelFullPath { get; set; }
        public int LocalServerPort { get; set; }
        public int LocalServerPort1 { get; set; }
        public int LocalServerPort2 { get; set; }
        public string LocalServerUrl { get; set; }
        public string LocalHttpServerUrlPrex { get; set; }
        public int LocalHttpServerPort { get; set; }
        public string AppVersion { get; set; }
        public string AppName { get; set; }
        public string AppCopyRight { get; set; }
        public int AppVer1 { get; set; }
        public int AppVer2 { get; set; }

        /// <summary>
        /// 平台网页的来源（协议+主机+端口）：云平台(ApiKind "2")取云服务地址，否则取BDIP服务地址
        /// </summary>
        public string ReadServelUrl()
        {
            // Only the exact string "2" selects the cloud URL; null, "1" or any other value uses
            // BdipServerUrl.
            string url = ApiKind == "2" ? BdipCloudServerUrl : BdipServerUrl;
            Uri uri;
            return Uri.TryCreate(url, UriKind.Absolute, out uri) ? uri.GetLeftPart(UriPartial.Authority) : string.Empty;
        }
    }
}
