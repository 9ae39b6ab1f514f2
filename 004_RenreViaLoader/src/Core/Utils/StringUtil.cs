/*
 * Static string helpers for the loader. They cover identifiers and file names built from GUIDs,
 * light parsing of flags, comma lists and keyed names, path normalising and joining with forward
 * or back slashes, file-type checks by extension, MD5 hashing, and command lines for starting
 * Tomcat under javaw and for the nginx batch scripts. The methods hold no state and mostly map
 * null or empty input to a fixed result instead of throwing.
 */
using ZenlaVia.Core.Commons;
using RenreViaLoader.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Utils;
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Web;

namespace RenreViaLoader.Core.Utils
{
    public class StringUtil
    {
        /// <summary>
        /// isSiteLang_zh
        /// </summary>
        /// <param name="lang"></param>
        /// <returns></returns>
        public static bool isSiteLang_zh(string lang)
        {
            // Null or empty counts as Chinese; otherwise only the exact, case-sensitive "zh"
            // matches, so "zh-CN" returns false.
            return string.IsNullOrEmpty(lang) || "zh".Equals(lang);
        }

        public static string BuildGuid()
        {
            // Guid.ToString gives lowercase 8-4-4-4-12 text, and removing the hyphens leaves 32
            // hex characters.
            return Guid.NewGuid().ToString().Replace("-", "");
        }

        public static string BuildSvfZipFileName(string guid, string userId, bool withExt)
        {
            // A missing guid is replaced by a new one. For example, guid "abc", userId "u1" and
            // withExt true give "u1_abc.zip"; with an empty userId the result is "abc.zip".
            string tempGuid = string.IsNullOrEmpty(guid) ? BuildGuid() : guid;

            if (withExt)
                tempGuid += ".zip";

            return string.IsNullOrEmpty(userId) ? tempGuid : userId + "_" + tempGuid;
        }

        public static string BuildSvfZipFileName(string guid, string userId)
        {
            return BuildSvfZipFileName(guid, userId, true);
        }

        public static string BuildGaltaRiaClientToken()
        {
            return "client_" + BuildGuid();
        }

        public static string GetGuid(string s, bool withBlank)
        {
            // Uses s as given, or a new lowercase hyphenated GUID when s is null or empty.
            string ret = string.IsNullOrEmpty(s) ? Guid.NewGuid().ToString().ToLower() : s;

            if (withBlank)
            {
                if (!ret.Contains("-"))
                {
                    // Inserts hyphens at the 8-4-4-4-12 positions, so s needs at least 32
                    // characters or Substring throws; any characters past the 32nd are dropped.
                    ret = ret.Substring(0, 8) + "-" + ret.Substring(8, 4) + "-" + ret.Substring(12, 4) + "-" + ret.Substring(16, 4) + "-" + ret.Substring(20, 12);
                }
            }
            else
            {
                if (ret.Contains("-"))
                    ret = ret.Replace("-", string.Empty).ToLower();
            }

            return ret;
        }

        public static string GetStrWhetherNullOrEmpty(string sourceStr, string strIfNullOrEmpty)
        {
            return string.IsNullOrEmpty(sourceStr) ? strIfNullOrEmpty : sourceStr;
        }

        public static string FechPersionKeyIndex(string key)
        {
            // For example, "person[12]" yields "12" and "person[]" yields an empty string, while
            // anything not starting with "person[" or lacking "]" yields null. Since the prefix
            // contains no "]", the first "]" always lies after the "[", so the length is never
            // negative.
            if (!string.IsNullOrEmpty(key) && key.StartsWith("person[") && key.Contains("]"))
            {
                int start = key.IndexOf("[") + 1;
                int end = key.IndexOf("]");
                int length = end - start;
                return (length == 0) ? string.Empty : key.Substring(start, length);
            }
            return null;
        }

        public static string GetUserId(string oralId, string defautId)
        {
            // Prefers oralId, then defautId, then a new lowercase hyphenated GUID.
            return string.IsNullOrEmpty(oralId) ? (string.IsNullOrEmpty(defautId) ? Guid.NewGuid().ToString().ToLower() : defautId) : oralId;
        }

        public static string cleanNull(string s)
        {
            if (string.IsNullOrEmpty(s))
                return string.Empty;

            s = s.Trim();

            // Whitespace is trimmed first, and the word null in any letter case maps to an empty
            // string, so " Null " becomes "".
            return "NULL".Equals(s.ToUpper()) ? string.Empty : s;
        }

        public static string GetFirstPart(string s)
        {
            if (string.IsNullOrEmpty(s))
                return s;

            // Returns the first non-empty comma-separated part, untrimmed. For example, ",a,b"
            // gives "a" and " ,a" gives " "; if every part is empty, as with ",,", the input is
            // returned unchanged.
            string[] ss = s.Split(',');
            if (ss != null && ss.Length > 0)
            {
                for (int i = 0; i < ss.Length; i++)
                {
                    string temp = ss[i];
                    if (!string.IsNullOrEmpty(temp))
                    {
                        return temp;
                    }
                }
            }
            return s;
        }

        public static string GenerateClientNo()
        {
            return ComputerUtil.GetMacAddress();
        }

        public static bool IsTrue(string s)
        {
            // Accepts "1" or "true" in any letter case; anything else, including "yes" or " true",
            // is false.
            return s != null && ("1".Equals(s) || "True".ToLower().Equals(s.ToLower()));
        }

        public static string BuildCommandLine_Javaw(string jdkPath, string tomcatPath)
        {
            // {0} is the JDK folder and {1} the Tomcat folder, and both are inserted without a
            // trailing separator. For example, jdk "C:\jdk" gives an executable of
            // "C:\jdk\bin\javaw.exe".
            string command_template = "\"{0}\\bin\\javaw.exe\" -Djava.util.logging.config.file=\"{1}\\conf\\logging.properties\" -Djava.util.logging.manager=org.apache.juli.ClassLoaderLogManager -Djava.endorsed.dirs=\"{1}\\endorsed\" -classpath \"{1}\\bin\\bootstrap.jar;{1}\\bin\\tomcat-juli.jar\" -Dcatalina.base=\"{1}\" -Dcatalina.home=\"{1}\" -Djava.io.tmpdir=\"{1}\\temp\" org.apache.catalina.startup.Bootstrap start";
            string command = string.Format(command_template, jdkPath, tomcatPath);
            return command;
        }

        public static CommandEntity BuildCommandEntity_Javaw(string jdkPath, string tomcatPath)
        {
            // Builds the same Tomcat start command as BuildCommandLine_Javaw, split into
            // executable and arguments, so {0} in the argument template here is the Tomcat folder.
            string exeName = string.Format("{0}\\bin\\javaw.exe", jdkPath);
            string command_template = "-Djava.util.logging.config.file=\"{0}\\conf\\logging.properties\" -Djava.util.logging.manager=org.apache.juli.ClassLoaderLogManager -Djava.endorsed.dirs=\"{0}\\endorsed\" -classpath \"{0}\\bin\\bootstrap.jar;{0}\\bin\\tomcat-juli.jar\" -Dcatalina.base=\"{0}\" -Dcatalina.home=\"{0}\" -Djava.io.tmpdir=\"{0}\\temp\" org.apache.catalina.startup.Bootstrap start";
            string arguments = string.Format(command_template, tomcatPath);
            CommandEntity commandEntity = new CommandEntity(exeName, arguments);
            return commandEntity;
        }

        //nginx.exe
        public static CommandEntity BuildCommandEntity_Nginx_start(string runPath)
        {
            string exeName = "nginx.exe";
            exeName = "start-nginx.bat";
            // runPath is prefixed as it stands, so it must end with a separator: "C:\ng\" gives
            // "C:\ng\start-nginx.bat". The arguments are empty.
            string exeName_full = string.Format("{0}"+ exeName, runPath);
            string arguments = "";
            CommandEntity commandEntity = new CommandEntity(exeName_full, arguments);
            return commandEntity;
        }

        //nginx.exe
        public static CommandEntity BuildCommandEntity_Nginx_reload(string runPath)
        {
            // Builds the same command as BuildCommandEntity_Nginx_start.
            string exeName = "nginx.exe";
            exeName = "start-nginx.bat";
            string exeName_full = string.Format("{0}" + exeName, runPath);
            string arguments = "";
            CommandEntity commandEntity = new CommandEntity(exeName_full, arguments);
            return commandEntity;
        }

        //nginx.exe
        public static CommandEntity BuildCommandEntity_Nginx_stop(string runPath)
        {
            string exeName = "nginx.exe";
            // Uses the same construction as the start method, but with the stop script.
            exeName = "stop-nginx.bat";
            string exeName_full = string.Format("{0}" + exeName, runPath);
            string arguments = "";
            CommandEntity commandEntity = new CommandEntity(exeName_full, arguments);
            return commandEntity;
        }

        public static string DealFilePath(string filePathBase, string fileFullPath, bool appendSep)
        {
            // Replace removes every occurrence of filePathBase, not only a leading one, and
            // fileFullPath must not be null. For example, base "C:\a\", full "C:\a\b\c.txt" and
            // appendSep true give "b/c.txt/".
            string path = fileFullPath.Replace(filePathBase, string.Empty) + (appendSep ? "/" : string.Empty);
            return DealFilePath(path);
        }

        public static string DealFilePath(string path)
        {
            // Converts every backslash to a forward slash; DealFilePath2 does the reverse.
            return path == null ? path : path.Replace("\\", "/");
        }

        public static string DealFilePath2(string path)
        {
            return path == null ? path : path.Replace("/", "\\");
        }

        public static bool StartsWithFileSep(string path)
        {
            return !string.IsNullOrEmpty(path) && (path.StartsWith("/") || path.StartsWith("\\"));
        }

        public static bool EndsWithFileSep(string path)
        {
            return !string.IsNullOrEmpty(path) && (path.EndsWith("/") || path.EndsWith("\\"));
        }

        /// <summary>
        /// path.StartsWith("/")
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string CombineStartsWithFileSep(string path)
        {
            if (string.IsNullOrEmpty(path))
                return path;

            if (!StartsWithFileSep(path))
            {
                // Either kind of slash counts as already present, so "\x" is left unchanged.
                path = "/" + path;
            }
            return path;
        }

        /// <summary>
        /// path.EndsWith("/")
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string CombineEndsWithFileSep(string path)
        {
            if (string.IsNullOrEmpty(path))
                return path;

            if (!EndsWithFileSep(path))
            {
                path = path + "/";
            }
            return path;
        }

        public static string Combine2(string path1, string path2, string sep = "\\")
        {
            return Combine(path1, path2, sep);
        }

        /// <summary>
        /// Adds sep only when neither side already has a separator at the join. For example, "a"
        /// and "b" give "a/b", and "a/" and "b" also give "a/b", but "a/" and "/b" give "a//b".
        /// </summary>
        public static string Combine(string path1, string path2, string sep = "/")
        {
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

        public static bool IsFileRevit(string s)
        {
            if (string.IsNullOrEmpty(s))
                return false;

            string temp = s.ToLower();
            // Compares on the lowercased name, so ".RVT" also matches.
            return temp.EndsWith(".rvt") || temp.EndsWith(".rfa");
        }

        public static bool IsFileNaviswork(string s)
        {
            if (string.IsNullOrEmpty(s))
                return false;

            string temp = s.ToLower();
            return temp.EndsWith(".nwc") || temp.EndsWith(".nwd") || temp.EndsWith(".dwg") || temp.EndsWith(".dwf") || temp.EndsWith(".dwfx");
        }

        public static string EncryptWithMD5(string source)
        {
            if (string.IsNullOrEmpty(source))
                return source;

            byte[] sor = Encoding.UTF8.GetBytes(source);
            MD5 md5 = MD5.Create();              //实例化一个md5对像  
                                                 // 加密后是一个字节类型的数组，这里要注意编码UTF8/Unicode等的选择
            var result = md5.ComputeHash(sor);
            // Each of the 16 hash bytes becomes two lowercase hex digits, giving a 32-character
            // string.
            var strbul = new StringBuilder(40);
            for (var i = 0; i < result.Length; i++)
            {
                //16进制转换  
                strbul.Append(result[i].ToString("x2"));
            }
            return strbul.ToString();
        }

        public static string PrependPath(string s)
        {
            // Only a forward slash counts here, unlike CombineStartsWithFileSep, so "\x" becomes
            // "/\x".
            return string.IsNullOrEmpty(s) ? s : (s.StartsWith("/") ? s : "/" + s);
        }

        public static string GetFilePathNameWithoutExt(string filePathName)
        {
            if (string.IsNullOrEmpty(filePathName))
                return filePathName;

            // Cuts at the last dot anywhere in the string, so a dot in a folder name counts when
            // the file itself has none: "d.v1\f" gives "d".
            int extIndex = filePathName.LastIndexOf(".");
            return extIndex < 0 ? filePathName : filePathName.Substring(0, extIndex);
        }

        public static List<int> featchDbIds(string dbids)
        {
            // Null or empty input gives null, not an empty list.
            if (string.IsNullOrEmpty(dbids))
            {
                return null;
            }

            List<int> dbIds = new List<int>();
            
            string[] ss = dbids.Split(',');
            foreach (string s in ss)
            {
                // Entries that parse to -1, the same value passed to TryParseInt as its fallback,
                // are left out, so "3,-1,5" gives 3 and 5.
                int temp = NumberUtil.TryParseInt(s, -1);
                if (temp != -1)
                {
                    dbIds.Add(temp);
                }
            }

            return dbIds;
        }
    }
}
