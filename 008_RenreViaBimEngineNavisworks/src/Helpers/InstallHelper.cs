/*
 * Saves and reads four string values under one subkey of HKEY_LOCAL_MACHINE: the install path,
 * client number, login info and run path. Each Save and Read pair passes the same base key, subkey
 * and value name to RegistryKeyUtil, so a read returns what the matching save stored. The save
 * methods hand back whatever SaveSubKeyValue reports.
 */
using RenreVia.BimEngine.Navisworks.Core.Model;
using RenreVia.BimEngine.Navisworks.Utility;
using Microsoft.Win32;
using System;

namespace RenreVia.BimEngine.Navisworks.Helpers
{
    public class InstallHelper
    {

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

        /// <summary>
        /// Static fields are initialized before any static method runs, even though they are
        /// declared after the methods, so the base key is opened once and shared by every method.
        /// The view follows the OS bitness, so a 32-bit process on 64-bit Windows still reaches the
        /// 64-bit hive instead of the redirected WOW6432Node branch.
        /// </summary>
        public static RegistryKey REGISTRY_NODE_KEY = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, Environment.Is64BitOperatingSystem ? RegistryView.Registry64 : RegistryView.Registry32);
        /// <summary>
        /// These fields are public and writable; changing one redirects every later save and read
        /// that uses it.
        /// </summary>
        public static string REGISTRY_SUB_KEY = @"SOFTWARE\BIM\RENREVIA";
        public static string REGISTRY_SUB_KEY_NAME = "InstallPath";
        public static string REGISTRY_SUB_KEY_NAME_CLIENTNO = "ClientNo";
        public static string REGISTRY_SUB_KEY_NAME_LOGIN_INFO = "LoginInfo";
        public static string REGISTRY_SUB_KEY_NAME_RUN_PATH = "RunPath";
    }
}
