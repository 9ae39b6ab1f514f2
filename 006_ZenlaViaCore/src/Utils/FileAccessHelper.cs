using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using ZenlaVia.Core.Log;

namespace ZenlaVia.Core.Utils
{
    /// <summary>
    /// File and folder helpers: sizes, blocks, MD5, lookups, copies and text files.
    /// </summary>
    public class FileAccessHelper
    {
        public static long GetFileSize(string filePath)
        {
            return File.Exists(filePath) ? new FileInfo(filePath).Length : 0;
        }

        public static byte[] ReadFileByte(string filePath)
        {
            return File.ReadAllBytes(filePath);
        }

        /// <summary>
        /// Block number index (from 0) of blockSize bytes; the last block holds what is left.
        /// </summary>
        public static byte[] ReadFileByte(string filePath, long index, long blockSize)
        {
            using (var stream = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                long start = index * blockSize;
                long length = Math.Max(0, Math.Min(blockSize, stream.Length - start));
                var data = new byte[length];
                stream.Seek(start, SeekOrigin.Begin);
                int read = 0;
                while (read < length)
                {
                    int n = stream.Read(data, read, (int)(length - read));
                    if (n <= 0) break;
                    read += n;
                }
                return data;
            }
        }

        /// <summary>
        /// MD5 as 32 lower-case hex digits; null for no data.
        /// </summary>
        public static string GetMd5HashFromByteArray(byte[] data)
        {
            if (data == null) return null;
            using (var md5 = MD5.Create())
                return ToHex(md5.ComputeHash(data));
        }

        public static string GetMd5HashFromFile(string filePath)
        {
            if (!File.Exists(filePath)) return null;
            using (var md5 = MD5.Create())
            using (var stream = File.OpenRead(filePath))
                return ToHex(md5.ComputeHash(stream));
        }

        private static string ToHex(byte[] hash)
        {
            var sb = new StringBuilder(32);
            foreach (byte b in hash)
                sb.Append(b.ToString("x2"));
            return sb.ToString();
        }

        /// <summary>
        /// The file exists and is not empty.
        /// </summary>
        public static bool ExistsNotNullFile(string filePath)
        {
            return !string.IsNullOrEmpty(filePath) && File.Exists(filePath) && new FileInfo(filePath).Length > 0;
        }

        /// <summary>
        /// The folder (or one below it) holds a file of that name.
        /// </summary>
        public static bool ContainsTranslateLog(string directory, string logFileName)
        {
            return Directory.Exists(directory) && Directory.GetFiles(directory, logFileName, SearchOption.AllDirectories).Length > 0;
        }

        public static int FindAllSubFileCount(string directory, bool recursive)
        {
            if (!Directory.Exists(directory)) return 0;
            return Directory.GetFiles(directory, "*", recursive ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly).Length;
        }

        /// <summary>
        /// Adds the files of the folder (with those of its sub-folders when recursive) to list and returns it.
        /// </summary>
        public static List<FileInfo> FindAllSubFile(string directory, List<FileInfo> list = null, bool recursive = true)
        {
            if (list == null) list = new List<FileInfo>();
            if (!Directory.Exists(directory)) return list;
            list.AddRange(new DirectoryInfo(directory).GetFiles("*", recursive ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly));
            return list;
        }

        /// <summary>
        /// Folders under directory that hold 2D views (*.f2d files).
        /// </summary>
        public static List<DirectoryInfo> FindF2dFilePath(string directory)
        {
            if (!Directory.Exists(directory)) return new List<DirectoryInfo>();
            return new DirectoryInfo(directory).GetDirectories("*", SearchOption.AllDirectories)
                .Where(d => d.GetFiles("*.f2d").Length > 0).ToList();
        }

        /// <summary>
        /// Sub-folders by full name.
        /// </summary>
        public static Dictionary<string, DirectoryInfo> GetSubDirectories(string directory)
        {
            if (!Directory.Exists(directory)) return new Dictionary<string, DirectoryInfo>();
            return new DirectoryInfo(directory).GetDirectories().ToDictionary(d => d.FullName, d => d);
        }

        /// <summary>
        /// Folders in after that were not in before (the new ones).
        /// </summary>
        public static Dictionary<string, DirectoryInfo> FindAdditionDirectories(Dictionary<string, DirectoryInfo> after, Dictionary<string, DirectoryInfo> before)
        {
            return after.Where(x => !before.ContainsKey(x.Key)).ToDictionary(x => x.Key, x => x.Value);
        }

        public static string GetFileDirectory(string filePath)
        {
            return Path.GetDirectoryName(filePath);
        }

        /// <summary>
        /// Extension with its dot, e.g. ".rvt".
        /// </summary>
        public static string GetFileExtention(string filePath)
        {
            return Path.GetExtension(filePath);
        }

        /// <summary>
        /// File name without folder and extension.
        /// </summary>
        public static string GetFileOralName(string filePath)
        {
            return Path.GetFileNameWithoutExtension(filePath);
        }

        public static string GetFileName(string filePath)
        {
            return Path.GetFileName(filePath);
        }

        public static bool CreateDirectory(string directory)
        {
            try
            {
                Directory.CreateDirectory(directory);
                return true;
            }
            catch (Exception ex)
            {
                LogService.Log(directory, ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Creates the folder the file goes in.
        /// </summary>
        public static bool CreateFileDirectory(string filePath)
        {
            var directory = Path.GetDirectoryName(filePath);
            return string.IsNullOrEmpty(directory) || CreateDirectory(directory);
        }

        public static void CopyFile(string source, string target)
        {
            CreateFileDirectory(target);
            File.Copy(source, target, true);
        }

        /// <summary>
        /// Copies unless the target already holds the same content; true when the target ends up like the source.
        /// </summary>
        public static bool CopyFileFilterByMd5(string source, string target)
        {
            try
            {
                if (File.Exists(target) && GetMd5HashFromFile(source) == GetMd5HashFromFile(target))
                    return true;
                CopyFile(source, target);
                return true;
            }
            catch (Exception ex)
            {
                LogService.Log(source, ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Copies a folder with everything in it.
        /// </summary>
        public static void CopyOldLabFilesToNewLab(string oldDirectory, string newDirectory)
        {
            Directory.CreateDirectory(newDirectory);
            foreach (var file in Directory.GetFiles(oldDirectory))
                File.Copy(file, Path.Combine(newDirectory, Path.GetFileName(file)), true);
            foreach (var directory in Directory.GetDirectories(oldDirectory))
                CopyOldLabFilesToNewLab(directory, Path.Combine(newDirectory, Path.GetFileName(directory)));
        }

        public static void DeleteFile(string filePath)
        {
            if (File.Exists(filePath))
                File.Delete(filePath);
        }

        public static void DeleteDirectory(string directory)
        {
            if (Directory.Exists(directory))
                Directory.Delete(directory, true);
        }

        /// <summary>
        /// Text of the file (UTF-8); empty when there is none.
        /// </summary>
        public static string ReaderTxtFile(string filePath)
        {
            return File.Exists(filePath) ? File.ReadAllText(filePath, Encoding.UTF8) : string.Empty;
        }

        /// <summary>
        /// Writes the text (UTF-8) over the file, creating its folder.
        /// </summary>
        public static void WriteTxtFile(string content, string filePath)
        {
            CreateFileDirectory(filePath);
            File.WriteAllText(filePath, content ?? string.Empty, new UTF8Encoding(false));
        }
    }
}
