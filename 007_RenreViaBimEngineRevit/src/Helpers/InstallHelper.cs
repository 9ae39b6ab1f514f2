/*
 * Persists installer and client settings in two places. Four string values (install path, client
 * number, login info, run path) are written to and read from named values under one registry
 * subkey of the local machine hive. A proxy configuration is kept as JSON in a file whose path
 * RegistryKeyUtil supplies. Every registry method passes the same shared base key and subkey with
 * a different value name, so the static fields at the bottom decide where each value lands.
 */
using Autodesk.Revit.DB;
using RenreVia.BimEngine.Revit.Core.Model;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model.Conf;
using ZenlaVia.Core.Utils;
using Microsoft.Win32;
using System;

namespace RenreVia.BimEngine.Revit.Helpers
{
    public class InstallHelper
    {

        /// <summary>
        /// Returns whatever RegistryKeyUtil reports for the write. The three save methods below
        /// follow the same pattern and differ only in the value name.
        /// </summary>
        public static bool RegistrySaveInstallPath(string installPath)
        {
            var issuccess = RegistryKeyUtil.SaveSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME, installPath);
            return issuccess;
        }
        public static bool RegistrySaveClientNo(string clientNo)
        {
            var issuccess = RegistryKeyUtil.SaveSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME_CLIENTNO, clientNo);
            return issuccess ;
        }

        public static bool RegistrySaveLoginInfo(string loginInfo)
        {
            var issuccess = RegistryKeyUtil.SaveSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME_LOGIN_INFO, loginInfo);
            return issuccess ;
        }

        public static bool RegistrySaveRunPath(string runPath)
        {
            var issuccess = RegistryKeyUtil.SaveSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME_RUN_PATH, runPath);
            return issuccess ;
        }

        /// <summary>
        /// Reads back what RegistrySaveInstallPath wrote, since both use REGISTRY_SUB_KEY_NAME; no
        /// default is substituted here.
        /// </summary>
        public static string RegistryReadInstallPath()
        {
            var installpath =   RegistryKeyUtil.ReadSubKeyValue(REGISTRY_NODE_KEY ,REGISTRY_SUB_KEY , REGISTRY_SUB_KEY_NAME);
          

            return installpath;
        }

        public static string RegistryReadClientNo()
        {
            var clientNo = RegistryKeyUtil.ReadSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME_CLIENTNO);

            return clientNo;
        }

        public static string RegistryReadLoginInfo()
        {
            var loginInfo = RegistryKeyUtil.ReadSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME_LOGIN_INFO);
            return loginInfo;
        }

        public static string RegistryReadRunPath()
        {
            var runPath = RegistryKeyUtil.ReadSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME_RUN_PATH);
            return runPath;
        }

        public static ProxySetEntity LoadProxySet()
        {
            try
            {
                var filePath = RegistryKeyUtil.GetProxySetConfPath();

                var dataStr = FileAccessHelper.ReaderTxtFile(filePath);

              var proxySet =  JsonHelper.Deserialize<ProxySetEntity>(dataStr);
                // A null deserialization result becomes an empty ProxySetEntity, so null is
                // returned only when reading or parsing throws.
                if (proxySet == null) proxySet = new ProxySetEntity();
                return proxySet;  
            }
            catch (Exception ex)
            {
                // Only the message is logged, and callers must handle the null result.
                LogService.Log(ex.Message);
                return null;
            }
        }

        public static bool StoreProxySet(ProxySetEntity proxySet)
        {
            // Any exception from serializing or writing is logged and turned into false rather
            // than propagated.
            try
            {
                var filePath = RegistryKeyUtil.GetProxySetConfPath();

                var dataStr = JsonHelper.Serialize(proxySet);
                FileAccessHelper.WriteTxtFile(dataStr,filePath);
                return true;
            }
            catch (Exception ex)
            {
                LogService.Log(ex.Message);
                return false;
            }
        }
 
        /// <summary>
        /// Opened once when the class is first used, before any method runs despite its position.
        /// On a 64-bit OS the 64-bit view is chosen, so a 32-bit process reaches the same key a
        /// 64-bit one would.
        /// </summary>
        public static RegistryKey REGISTRY_NODE_KEY = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, Environment.Is64BitOperatingSystem ? RegistryView.Registry64 : RegistryView.Registry32);
        public static string REGISTRY_SUB_KEY = @"SOFTWARE\BIM\RENREVIA";
        public static string REGISTRY_SUB_KEY_NAME = "InstallPath";
        public static string REGISTRY_SUB_KEY_NAME_CLIENTNO = "ClientNo";
        public static string REGISTRY_SUB_KEY_NAME_LOGIN_INFO = "LoginInfo";
        public static string REGISTRY_SUB_KEY_NAME_RUN_PATH = "RunPath";
    }
}
