/*
 * Static helpers for strings used across the core library: GUID-based ids and file names, null or
 * empty fallbacks, path separator normalising and joining, file-extension checks, an MD5 hex
 * digest, comma-list parsing, command lines for a Java server process, and replacing English
 * licence labels with Chinese text. Every method is static and keeps no state, so calls can happen
 * in any order. Many helpers treat null or empty input as a case of their own, returning a
 * fallback, null or the input itself rather than throwing. Path helpers emit forward slashes,
 * except DealFilePath2, which follows the platform separator.
 */
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Text;

namespace ZenlaVia.Core.Utils
{
    public class StringUtil
    {
        /// <summary>
        /// Null or empty counts as the zh site language. Any other value must equal "zh" exactly,
        /// so "ZH" or "zh-CN" give false.
        /// </summary>
        public static bool isSiteLang_zh(string lang)
        {
            return String.IsNullOrEmpty(lang) || "zh" == lang;
        }

        //--------------------------------------------------------
        //Guid
        /// <summary>
        /// 生成没有-的Guid
        /// </summary>
        /// <returns></returns>
        public static string BuildGuid()
        {
            // Guid.ToString() gives the 36-character 8-4-4-4-12 form. Removing the four hyphens
            // leaves 32 lowercase hex characters.
            return Guid.NewGuid().ToString().Replace("-", "");
        }

        /// <summary>
        /// BuildSvfZipFileName
        /// </summary>
        /// <param name="guid"></param>
        /// <param name="userId"></param>
        /// <param name="withExt"></param>
        /// <returns></returns>
        public static string BuildSvfZipFileName(string guid, string userId, bool withExt)
        {
            // An empty guid gets a fresh hyphenless one, so the name is new on each call only when
            // no guid is passed in.
            string s1 = string.IsNullOrEmpty(guid) ? BuildGuid() : guid;
            if (withExt)
                s1 += ".zip";
            // The user id is a prefix added after the extension, e.g. guid "abc", userId "u1" and
            // withExt true give "u1_abc.zip"; with no userId the result is just "abc.zip".
            return string.IsNullOrEmpty(userId) ? s1 : userId + "_" + s1;
        }
        /// <summary>
        /// BuildSvfZipFileName
        /// </summary>
        /// <param name="guid"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public static string BuildSvfZipFileName(string guid, string userId)
        {
            // This overload always adds the .zip extension.
            return BuildSvfZipFileName(guid, userId, true);
        }

        /// <summary>
        /// BuildGaltaRiaClientToken
        /// </summary>
        /// <returns></returns>
        public static string BuildGaltaRiaClientToken()
        {
            // The token is "client_" followed by the 32-character hyphenless GUID, 39 characters
            // in all.
            return "client_" + BuildGuid();
        }

        /// <summary>
        /// GetGuid
        /// </summary>
        /// <param name="s"></param>
        /// <param name="withBlank"></param>
        /// <returns></returns>
        public static string GetGuid(string s, bool withBlank)
        {
            // Null or empty input is replaced by a new lowercase hyphenated GUID. Given input is
            // used as it stands, without any format check.
            string s1 = string.IsNullOrEmpty(s) ? Guid.NewGuid().ToString().ToLower() : s;
            if (withBlank)
            {
                // Any input that already has a hyphen anywhere is returned unchanged.
                if (!s1.Contains("-"))
                {
                    // Hyphens go back in at the 8-4-4-4-12 positions, so the input must have at
                    // least 32 characters or Substring throws. For example, a 32-character hex
                    // string becomes the 36-character form.
                    s1 = s1.Substring(0, 8) + "-" + s1.Substring(8, 4) + "-" + s1.Substring(12, 4) + "-" + s1.Substring(16, 4) + "-" + s1.Substring(20, 12);
                }
            }
            else
            {
                // Stripping hyphens also lowercases the text. An input with no hyphen keeps the
                // case it was given in.
                if (s1.Contains("-"))
                    s1 = s1.Replace("-", string.Empty).ToLower();
            }

            return s1;
        }
        
        /// <summary>
        /// GetStrWhetherNullOrEmpty
        /// </summary>
        /// <param name="sourceStr"></param>
        /// <param name="strIfNullOrEmpty"></param>
        /// <returns></returns>
        public static string GetStrWhetherNullOrEmpty(string sourceStr, string strIfNullOrEmpty)
        {
            return string.IsNullOrEmpty(sourceStr) ? strIfNullOrEmpty : sourceStr;
        }

        /// <summary>
        /// FechPersionKeyIndex
        /// </summary>
        /// <example>
        /// person[0][roleType],person[3][deptId],person[0][phase]
        /// </example>
        /// <param name="key"></param>
        /// <returns></returns>
        public static string FechPersionKeyIndex(string key)
        {
            // Only keys that start with "person[" and contain "]" are parsed; any other key gives
            // null.
            if (string.IsNullOrEmpty(key) || !key.StartsWith("person[") || !key.Contains("]"))
            {
                return null;
            }

            // The prefix check puts the first "[" at position 6, so the index is the text from
            // position 7 up to the first "]". For example, "person[3][deptId]" gives "3" and
            // "person[][x]" gives an empty string.
            int nStartIndex = key.IndexOf("[") + 1;
            int nEndIndex = key.IndexOf("]");
            int nLength = nEndIndex - nStartIndex;
            if (nLength == 0)
                return string.Empty;
            return key.Substring(nStartIndex, nLength);
        }

        /// <summary>
        /// GetUserId
        /// </summary>
        /// <param name="oralId"></param>
        /// <param name="defautId"></param>
        /// <returns></returns>
        public static string GetUserId(string oralId, string defautId)
        {
            // The fallback is first defautId and, when that is empty too, a new lowercase
            // hyphenated GUID, so the result is never null or empty.
            return string.IsNullOrEmpty(oralId) ?
                    string.IsNullOrEmpty(defautId) ? Guid.NewGuid().ToString().ToLower() : defautId
                    : oralId;
        }

        /// <summary>
        /// cleanNull
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static string cleanNull(string s)
        {
            // Null, empty, whitespace-only and any casing of "NULL" after trimming (e.g. " null ")
            // all become an empty string. Any other value comes back trimmed.
            if (string.IsNullOrEmpty(s))
                return string.Empty;
            s = s.Trim();
            return "NULL" == s.ToUpper() ? string.Empty : s;
        }

        /// <summary>
        /// GetFirstPart
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static string GetFirstPart(string s)
        {
            if (string.IsNullOrEmpty(s))
                return s;
            // Returns the first non-empty comma-separated item, e.g. ",,a,b" gives "a". When every
            // item is empty, as in ",,", the original string is returned. Items are not trimmed,
            // so " a" keeps its space.
            var tmps = s.Split(new char[] { ',' });
            if (tmps != null && tmps.Length > 0)
            {
                for (int i = 0; i < tmps.Length; i++)
                {
                    var tmp = tmps[i];
                    if (!string.IsNullOrEmpty(tmp))
                    {
                        return tmp;
                    }
                }
            }
            return s;
        }

        #region utils
        /// <summary>
        /// GenerateClientNo
        /// </summary>
        /// <returns></returns>
        public static string GenerateClientNo()
        { 
            // The client number is whatever ComputerUtil.GetMacAddress returns; nothing is added
            // to it here.
            return ComputerUtil.GetMacAddress();
        }

        /// <summary>
        /// IsTrue
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static bool IsTrue(string s)
        {
            // True only for "1" or any casing of "true". Null, "yes" and " true" with spaces give
            // false.
            return s != null && ("1" == s || "True".ToLower().Equals(s.ToLower()));
        }

        /// <summary>
        /// BuildCommandLine_Javaw
        /// </summary>
        /// <param name="jdkPath"></param>
        /// <param name="tomcatPath"></param>
        /// <returns></returns>
        public static string BuildCommandLine_Javaw(string jdkPath, string tomcatPath)
        {
            // {0} is the JDK directory whose bin\javaw.exe is launched. {1} is the server
            // directory, used for the logging config, the two classpath jars, base, home and temp.
            // Each path sits inside double quotes, so spaces in a directory stay within one
            // argument.
            string sDest = @"""{0}\bin\javaw.exe"" -Djava.util.logging.config.file=""{1}\conf\logging.properties"" -Djava.util.logging.manager=org.apache.juli.ClassLoaderLogManager -Djava.endorsed.dirs=""{1}\endorsed"" -classpath ""{1}\bin\bootstrap.jar;{1}\bin\tomcat-juli.jar"" -Dcatalina.base=""{1}"" -Dcatalina.home=""{1}"" -Djava.io.tmpdir=""{1}\temp"" org.apache.catalina.startup.Bootstrap start";
            return string.Format(sDest, jdkPath, tomcatPath); ;
        }

        /// <summary>
        /// BuildCommandEntity_Javaw
        /// </summary>
        /// <param name="jdkPath"></param>
        /// <param name="tomcatPath"></param>
        /// <returns></returns>
        public static Model.CommandEntity BuildCommandEntity_Javaw(string jdkPath, string tomcatPath)
        {
            // The launch is the same as in BuildCommandLine_Javaw, split into the executable path
            // and its argument text. Only tomcatPath fills the argument placeholders. The two
            // parts go to the CommandEntity constructor in that order.
            string sFilePath = string.Format(@"{0}\bin\javaw.exe", jdkPath);
            string sCommand = @"-Djava.util.logging.config.file=""{0}\conf\logging.properties"" -Djava.util.logging.manager=org.apache.juli.ClassLoaderLogManager -Djava.endorsed.dirs=""{0}\endorsed"" -classpath ""{0}\bin\bootstrap.jar;{0}\bin\tomcat-juli.jar"" -Dcatalina.base=""{0}"" -Dcatalina.home=""{0}"" -Djava.io.tmpdir=""{0}\temp"" org.apache.catalina.startup.Bootstrap start";
            sCommand = string.Format(sCommand, tomcatPath);
            Model.CommandEntity commandEntity = new Model.CommandEntity(sFilePath, sCommand);
            return commandEntity;
        }

        /// <summary>
        /// BuildCommandEntity_Nginx_start
        /// </summary>
        /// <param name="runPath"></param>
        /// <returns></returns>
        public static Model.CommandEntity BuildCommandEntity_Nginx_start(string runPath)
        {
            string sFileName = "nginx.exe";
            sFileName = "start-nginx.bat";
            // runPath is prefixed with no separator added, so it must already end with one, e.g.
            // "C:\srv\" gives "C:\srv\start-nginx.bat". The argument text is empty.
            string sFilePath = string.Format(@"{0}"+ sFileName , runPath);
            string sCommand = @"";
            Model.CommandEntity commandEntity = new Model.CommandEntity(sFilePath, sCommand);
            return commandEntity;
        }

        /// <summary>
        /// BuildCommandEntity_Nginx_reload
        /// </summary>
        /// <param name="runPath"></param>
        /// <returns></returns>
        public static Model.CommandEntity BuildCommandEntity_Nginx_reload(string runPath)
        {
            string sFileName = "nginx.exe";
            sFileName = "start-nginx.bat";
            // As in the start method, runPath must end with a separator, and no arguments are
            // passed.
            string sFilePath = string.Format(@"{0}" + sFileName, runPath);
            string sCommand = @"";
            Model.CommandEntity commandEntity = new Model.CommandEntity(sFilePath, sCommand);
            return commandEntity;
        }

        /// <summary>
        /// BuildCommandEntity_Nginx_stop
        /// </summary>
        /// <param name="runPath"></param>
        /// <returns></returns>
        public static Model.CommandEntity BuildCommandEntity_Nginx_stop(string runPath)
        {
            string sFileName = "nginx.exe";
            sFileName = "stop-nginx.bat";
            // Points at stop-nginx.bat directly inside runPath, which again needs a trailing
            // separator.
            string sFilePath = string.Format(@"{0}" + sFileName, runPath);
            string sCommand = @"";
            Model.CommandEntity commandEntity = new Model.CommandEntity(sFilePath, sCommand);
            return commandEntity;
        }
        #endregion

        #region filepath

        /// <summary>
        /// DealFilePath
        /// </summary>
        /// <param name="filePathBase"></param>
        /// <param name="fileFullPath"></param>
        /// <param name="appendSep"></param>
        /// <returns></returns>
        public static string DealFilePath(string filePathBase, string fileFullPath, bool appendSep)
        {
            // Every occurrence of filePathBase is removed, not only a leading one. The result then
            // optionally gets "/" and has its backslashes turned into slashes, e.g. base "C:\data"
            // and full "C:\data\a\b.txt" give "/a/b.txt". String.Replace rejects a null or empty
            // old value, so filePathBase must be non-empty, and a null fileFullPath throws here.
            var path = fileFullPath.Replace(filePathBase, string.Empty) + (appendSep ? "/" : string.Empty);
            return DealFilePath(path);
        }

        /// <summary>
        /// DealFilePath
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string DealFilePath(string path)
        {
            // Null stays null. Only backslashes change; doubled separators are left as they are.
            return path?.Replace("\\", "/");
        }

        /// <summary>
        /// DealFilePath2
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string DealFilePath2(string path)
        {
            // The platform's separator: backslashes on Windows, slashes where "\\" is no separator (Mono on Linux).
            return System.IO.Path.DirectorySeparatorChar == '\\' ? path?.Replace("/", "\\") : path?.Replace("\\", "/");
        }

        /// <summary>
        /// StartsWithFileSep
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static bool StartsWithFileSep(string path)
        {
            // Accepts either separator, so it works on paths both before and after DealFilePath.
            return !string.IsNullOrEmpty(path) &&
                    (path.StartsWith("/") || path.StartsWith("\\"));
        }

        /// <summary>
        /// EndsWithFileSep
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static bool EndsWithFileSep(string path)
        {
            return !string.IsNullOrEmpty(path) &&
                    (path.EndsWith("/") || path.EndsWith("\\"));
        }
        /// <summary>
        /// CombineStartsWithFileSep
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string CombineStartsWithFileSep(string path)
        {
            if (string.IsNullOrEmpty(path))
                return path;
            // A leading "/" is added only when neither separator starts the path, so "a/b" gives
            // "/a/b" while "\a" stays as it is. Null or empty input is returned as is.
            if (!StartsWithFileSep(path))
            {
                path = "/" + path;
            }
            return path;
        }
        /// <summary>
        /// CombineEndsWithFileSep
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string CombineEndsWithFileSep(string path)
        {
            if (string.IsNullOrEmpty(path))
                return path;
            // A "/" is added only when the path ends in neither kind of separator, e.g. "a" gives
            // "a/" and "a\" stays.
            if (!EndsWithFileSep(path))
            {
                path += "/";
            }
            return path;
        }

        /// <summary>
        /// RemoveEndsWithFileSep
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string RemoveEndsWithFileSep(string path)
        {
            if (string.IsNullOrEmpty(path))
                return path;
            if (EndsWithFileSep(path))
            {
                // Removes just one trailing separator of either kind, so "a//" becomes "a/".
                path = path.Substring(0, path.Length - 1);
            }
            return path;
        }

        /// <summary>
        /// Combine
        /// </summary>
        /// <param name="path1"></param>
        /// <param name="path2"></param>
        /// <param name="sep"></param>
        /// <returns></returns>
        public static string Combine(string path1, string path2, string sep = "/")
        {
            // If either side is empty, the other side is returned unchanged. sep is added only
            // when path1 has no trailing separator and path2 has no leading one, e.g. ("a", "b")
            // gives "a/b" and ("a/", "b") gives "a/b". Separators are never stripped.
            if (string.IsNullOrEmpty(path1))
                return path2;
            else if (string.IsNullOrEmpty(path2))
                return path1;
            else if (!StartsWithFileSep(path2) && !EndsWithFileSep(path1))
            {
                return path1 + sep + path2;
            }
            else
            {
                return path1 + path2;
            }
        }

        /// <summary>
        /// IsFileRevit
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static bool IsFileRevit(string s)
        {
            if (string.IsNullOrEmpty(s))
                return false;
            var s1 = s.ToLower();
            // The check ignores case and looks only at the end, so "X.RVT" matches but "x.rvt.bak"
            // does not.
            return s1.EndsWith(".rvt") || s1.EndsWith(".rfa");
        }

        /// <summary>
        /// IsFileNaviswork
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static bool IsFileNaviswork(string s)
        {
            if (string.IsNullOrEmpty(s))
                return false;
            var s1 = s.ToLower();
            // Five extensions count, compared without regard to case. ".dwfx" is listed on its own
            // because it does not end with ".dwf".
            return s1.EndsWith(".nwc") || s1.EndsWith(".nwd") || s1.EndsWith(".dwg") || s1.EndsWith(".dwf") || s1.EndsWith(".dwfx");
        }

        #endregion

        #region Crypto

        /// <summary>
        /// EncryptWithMD5
        /// </summary>
        /// <param name="source"></param>
        /// <returns></returns>
        public static string EncryptWithMD5(string source)
        {
            // Null or empty input is returned unchanged instead of hashed, so the result is not
            // always a 32-character digest.
            if (string.IsNullOrEmpty(source))
                return source;
            //将字符串保存到一个byte类型的数组中
            byte[] data = Encoding.UTF8.GetBytes(source);
            //实例化一个md5对像
            MD5 md5 = MD5.Create();
            // 加密后是一个字节类型的数组，这里要注意编码UTF8/Unicode等的选择　
            byte[] md5Data = md5.ComputeHash(data);
            // Each of the 16 hash bytes is written as two lowercase hex digits, so equal input
            // always gives the same text. That text can be compared with other lowercase MD5 hex
            // strings.
            StringBuilder md5Str = new StringBuilder(40);
            for (int i = 0; i < md5Data.Length; i++)
            {
                md5Str.Append(md5Data[i].ToString("x2"));//加密结果"x2"结果为32位
            }
            return md5Str.ToString();
        }

        /// <summary>
        /// EncryptUserIdWithMD5：用户Id的MD5校验串
        /// </summary>
        /// <param name="userId"></param>
        /// <returns></returns>
        public static string EncryptUserIdWithMD5(string userId)
        {
            // Gives the same digest as EncryptWithMD5, so a null or empty user id comes back
            // unchanged.
            return EncryptWithMD5(userId);
        }
        #endregion
        #region other

        /// <summary>
        /// PrependPath
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static string PrependPath(string s)
        {
            // Only a leading "/" counts here, unlike CombineStartsWithFileSep, so "\a" becomes
            // "/\a".
            return string.IsNullOrEmpty(s) ? s : s.StartsWith("/") ? s : "/" + s;
        }

        /// <summary>
        /// GetFilePathNameWithoutExt
        /// </summary>
        /// <param name="filePathName"></param>
        /// <returns></returns>
        public static string GetFilePathNameWithoutExt(string filePathName)
        {
            // Cuts at the last dot, e.g. "a/b.tar.gz" gives "a/b.tar". Input with no dot is
            // returned as is.
            return string.IsNullOrEmpty(filePathName) || filePathName.LastIndexOf(".") < 0 ? filePathName : filePathName.Substring(0, filePathName.LastIndexOf("."));
        }
        #endregion

        #region revit

        /// <summary>
        /// Null or empty input gives null, not an empty list.
        /// </summary>
        public static List<int> featchDbIds(string dbids)
        {
            if (string.IsNullOrEmpty(dbids))
            {
                return null;
            }

            List<int> dbidIntList = new List<int>();

            string[] dbidStringList = dbids.Split(',');
            foreach (string dbidString in dbidStringList)
            {
                // An entry for which NumberUtil.TryParseInt yields the -1 fallback is skipped, and
                // so is a real id of -1. Duplicates and the input order are kept.
                int dbidInt = NumberUtil.TryParseInt(dbidString, -1);
                if (dbidInt != -1)
                {
                    dbidIntList.Add(dbidInt);
                }
            }

            return dbidIntList;
        }
        #endregion

        #region license

        /// <summary>
        /// FormatLicenseModeLabel
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static string FormatLicenseModeLabel(string s)
        {
            if (string.IsNullOrEmpty(s)) {
                return s;
            }
            // Each mode word is replaced wherever it occurs, so combined text such as "Trial,
            // UsbKey" is translated word by word. Unknown words stay in English.
            s = s.Replace("Trial", "试用").Replace("LicenseFile", "授权文件").Replace("UsbKey", "USB加密狗");
            return s;
        }
        
        /// <summary>
        /// FormatLicenseStatusLabel
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static string FormatLicenseStatusLabel(string s)
        {
            if (string.IsNullOrEmpty(s))
            {
                return s;
            }
            // Order matters: "Invalid Hardware" and "Invalid Module" are replaced before the bare
            // "Invalid". If "Invalid" went first, the longer phrases would no longer match. Both
            // "Banned" phrases map to the same label.
            s = s.Replace("Activated", "有效")
                .Replace("License Banned", "授权被禁用")
                .Replace("Issuer Banned", "授权被禁用")
                .Replace("Destroyed", "授权已被销毁")
                .Replace("Expired", "过期")
                .Replace("Invalid Hardware", "硬件编码不匹配")
                .Replace("Subscription", "订阅")
                .Replace("Invalid Module", "授权中不包含当前产品模块")
                .Replace("Invalid", "授权不匹配")
                .Replace("Quota", "使用次数")
                .Replace("used by", "/");
            return s;
        }

        #endregion
    }
}
