/*
 * Resolves paths against the running assembly's folder and supplies a client number. The number is
 * read from the registry. When none is found, one is generated and RSA-encrypted; a stored value
 * that is not Base64 is encrypted instead. The result is cached in a static field after the first
 * read, and the setter replaces the cache and writes it to the registry and the app settings.
 */
using RenreVia.BimEngine.Navisworks.Helpers;
using System;
using System.IO;
using System.Reflection;

using System.Web;
using System.Security.Principal;
using RenreVia.BimEngine.Navisworks.Log;
using System.Text.RegularExpressions;
using RenreVia.BimEngine.Navisworks.TransModel;

namespace RenreVia.BimEngine.Navisworks.Utility
{
    /// <summary>
    /// 应用程序辅助类
    /// </summary>
    public static class AppHelper
    {
        public static string GetPath(string relatePath)
        {
            // The base is the folder holding the executing assembly, not the working directory, so
            // results do not depend on how the host was started.
            string appBasePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            return Path.Combine(appBasePath, relatePath);
        }

        /// <summary>
        /// 应用程序基础目录
        /// </summary>
        public static string AppBasePath
        {
            get { return FileAccessHelper.GetFileDirectory(Assembly.GetExecutingAssembly().Location); }
        }


        private static string clientNo;
        /// <summary>
        /// 客户端编号
        /// </summary>
        public static string ClientNo
        {
            get
            {
                // The field is filled once, and later reads skip the registry until the setter
                // assigns a new value.
                if (clientNo == null)
                {
                    clientNo = InstallHelper.RegistryReadClientNo();
                    byte[] bs;
                    // The Base64 check runs on the value as read, before any generation, so its
                    // result decides the else-if branch below.
                    var isBase64 = TransModelService.Instance.IsBase64(clientNo, out bs);

                    if (string.IsNullOrEmpty(clientNo))
                    {
                        clientNo = StringUtil.GenerateClientNo();

                        var key = "<RSAKeyValue><Modulus>5m9m14XH3oqLJ8bNGw9e4rGpXpcktv9MSkHSVFVMjHbfv+SJ5v0ubqQxa5YjLN4vc49z7SVju8s0X4gZ6AzZTn06jzWOgyPRV54Q4I0DCYadWW4Ze3e+BOtwgVU1Og3qHKn8vygoj40J6U85Z/PTJu3hN1m75Zr195ju7g9v4Hk=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>";
                        // RSA加密
                        clientNo = TransModelService.Instance.RSAEncrypt(key, clientNo);

                        var ret = InstallHelper.RegistrySaveClientNo(clientNo);
                        // App settings serve only as a fallback when the registry write reports
                        // failure; reading ClientNo here returns the field just set, without a
                        // second lookup.
                        if (!ret) { AppConfigHelper.SaveAppSetting("ClientNo", ClientNo); }
                    }
                    else if(!isBase64)
                    {

                        // A stored non-Base64 value is encrypted here, but only the cache field
                        // and the cache file get the encrypted form; the registry is not
                        // rewritten.
                        var key = "<RSAKeyValue><Modulus>5m9m14XH3oqLJ8bNGw9e4rGpXpcktv9MSkHSVFVMjHbfv+SJ5v0ubqQxa5YjLN4vc49z7SVju8s0X4gZ6AzZTn06jzWOgyPRV54Q4I0DCYadWW4Ze3e+BOtwgVU1Og3qHKn8vygoj40J6U85Z/PTJu3hN1m75Zr195ju7g9v4Hk=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>";
                        // RSA加密
                        clientNo = TransModelService.Instance.RSAEncrypt(key, clientNo);
                        string filePath = Path.Combine(DriverUtil.PragramData_RenreVia, "Cache", "ClientNo.cache");
                        if (File.Exists(filePath)) 
                        {
                            string codeString = FileAccessHelper.ReaderTxtFile(filePath);
                            // The pattern is the escaped file text itself, so a non-empty file has
                            // its whole content replaced by the encrypted number.
                            codeString = Regex.Replace(codeString, Regex.Escape(codeString), clientNo);
                            File.WriteAllText(filePath, codeString);
                        }
                    }
                }

                return clientNo;
            }
            set
            {
                clientNo = value;

                
                // Unlike the getter, the setter writes to both the registry and the app settings
                // every time.
                InstallHelper.RegistrySaveClientNo(clientNo);

                AppConfigHelper.SaveAppSetting("ClientNo", ClientNo);
            }
        }
    }
}
