/*
 * Keeps install paths and cached login text as values under one registry key of the local machine,
 * through RegistryKeyUtil. A lazily created singleton gives a save method for each value name and
 * read methods for two of them; every call targets the same base key and subkey and differs only
 * in the value name. HasInstallPathNew treats a missing or empty new path as none, and IsBase64
 * checks text before it is decoded.
 */
using ZenlaVia.Core.Utils;
using Microsoft.Win32;
using System;

namespace ZenlaVia.Core.Service
{
    /// <summary>
    /// 安装信息：安装路径（当前、旧、待迁移的新路径）和登录缓存，经 RegistryKeyUtil 保存
    /// </summary>
    public class InstallService : BaseService
    {
        private static InstallService instance;
        public static InstallService Instance
        {
            get
            {
                // Created on first use; later reads return the same instance.
                if (instance == null) instance = new InstallService();
                return instance;
            }
        }

        /// <summary>
        /// The view follows the operating system, not the process, so a 32-bit process on 64-bit
        /// Windows still reads the 64-bit view rather than the redirected one.
        /// </summary>
        public static RegistryKey REGISTRY_NODE_KEY = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, Environment.Is64BitOperatingSystem ? RegistryView.Registry64 : RegistryView.Registry32);
        public static string REGISTRY_SUB_KEY = @"SOFTWARE\BIM\RENREVIA";
        public static string REGISTRY_SUB_KEY_NAME = "InstallPath";
        public static string REGISTRY_SUB_KEY_NAME_OLD = "InstallPathOld";
        public static string REGISTRY_SUB_KEY_NAME_NEW = "InstallPathNew";
        public static string REGISTRY_SUB_KEY_NAME_LOGIN_INFO = "LoginInfo";

        public bool RegistrySaveInstallPath(string installPath)
        {
            return RegistryKeyUtil.SaveSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME, installPath);
        }

        public bool RegistrySaveInstallPathOld(string installPath)
        {
            return RegistryKeyUtil.SaveSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME_OLD, installPath);
        }

        /// <summary>
        /// 待迁移的新安装路径；"" 表示没有
        /// </summary>
        public bool RegistrySaveInstallPathNew(string installPath)
        {
            return RegistryKeyUtil.SaveSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME_NEW, installPath);
        }

        public bool RegistrySaveLoginInfo(string loginInfo)
        {
            return RegistryKeyUtil.SaveSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME_LOGIN_INFO, loginInfo);
        }

        public string RegistryReadInstallPath()
        {
            return RegistryKeyUtil.ReadSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME);
        }

        public string RegistryReadInstallPathNew()
        {
            return RegistryKeyUtil.ReadSubKeyValue(REGISTRY_NODE_KEY, REGISTRY_SUB_KEY, REGISTRY_SUB_KEY_NAME_NEW);
        }

        public bool HasInstallPathNew()
        {
            // Null and "" both mean no pending new path, matching the empty string saved to clear
            // it.
            return !string.IsNullOrEmpty(RegistryReadInstallPathNew());
        }

        /// <summary>
        /// s 是否为 Base64 文本，是则 bytes 为其内容
        /// </summary>
        public bool IsBase64(string s, out byte[] bytes)
        {
            bytes = null;
            // Length must be a multiple of 4, so unpadded text such as "YWI" is rejected before
            // decoding, while "YWI=" passes and gives two bytes.
            if (string.IsNullOrEmpty(s) || s.Length % 4 != 0)
                return false;
            try
            {
                bytes = Convert.FromBase64String(s);
                return true;
            }
            catch (FormatException)
            {
                // FromBase64String throws FormatException on characters outside the Base64
                // alphabet or on misplaced padding; that case returns false with bytes left null.
                return false;
            }
        }
    }
}
