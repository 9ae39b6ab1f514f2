/*
 * Compresses files or folder trees into zip archives with SharpZipLib and extracts all or selected
 * entries back to disk, with an optional password. Zip dispatches to ZipDirectory or ZipFile
 * depending on what the path names. ZipDirectory recurses through subfolders and writes one entry
 * per folder and per file, reading each file whole into memory. UnZip and UnZipSomeFiles stream
 * entries out in 2048-byte chunks and skip any entry whose resolved path falls outside the target
 * folder. Failures are logged and reported through the return value rather than thrown.
 */
using ZenlaVia.Core.Log;
using ICSharpCode.SharpZipLib.Checksum;
using ICSharpCode.SharpZipLib.Zip;
using System;
using System.Collections.Generic;
using System.IO;

namespace ZenlaVia.Core.Utils
{
    public class ZipUtil
    {
        /// <summary>
        /// Compares full paths with a trailing separator so that a sibling such as "out2" does not
        /// pass for "out", and entries whose ".." segments climb out of the folder are rejected.
        /// The comparison ignores case.
        /// </summary>
        private static bool IsInsideFolder(string folder, string fileName)
        {
            string root = Path.GetFullPath(folder);
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()))
                root += Path.DirectorySeparatorChar;
            string full = Path.GetFullPath(fileName);
            return full.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Writes one folder's entry, then its files, then recurses into its subfolders, naming
        /// entries relative to parentFolderName. For C:\data\docs with parent "", the folder entry
        /// is "docs/" and a file becomes "docs/a.txt". A subfolder img is then zipped with parent
        /// "docs", which gives "docs\img/".
        /// </summary>
        private static bool ZipDirectory(string folderToZip, ZipOutputStream zipStream, string parentFolderName)
        {
            bool result = true;
            string[] folders, filenames;
            ZipEntry entry = null;
            FileStream fs = null;
            Crc32 crc = new Crc32();
            try
            {
                entry = new ZipEntry(Path.Combine(parentFolderName, Path.GetFileName(folderToZip) + "/"));
                zipStream.PutNextEntry(entry);
                zipStream.Flush();

                filenames = Directory.GetFiles(folderToZip);
                foreach (string file in filenames)
                {

                    fs = File.OpenRead(file);
                    // The whole file is buffered so that its size and CRC-32 are known and set on
                    // the entry before PutNextEntry writes its header.
                    byte[] buffer = new byte[fs.Length];
                    fs.Read(buffer, 0, buffer.Length);
                    entry = new ZipEntry(Path.Combine(parentFolderName, Path.GetFileName(folderToZip) + "/" + Path.GetFileName(file)));

                    entry.DateTime = DateTime.Now;
                    entry.Size = fs.Length;

                    fs.Close();

                    // Reset between files so each CRC covers only that file's bytes.
                    crc.Reset();
                    crc.Update(buffer);

                    entry.Crc = crc.Value;
                    zipStream.PutNextEntry(entry);

                    zipStream.Write(buffer, 0, buffer.Length);

                }
            }
            catch
            {
                // Any error stops this folder's remaining files and makes the result false, but
                // the subfolders below are still visited.
                result = false;
            }
            finally
            {
                if (fs != null)
                {
                    fs.Close();
                    fs.Dispose();
                }
                if (entry != null)
                {
                    entry = null;
                }
                GC.Collect();
                GC.Collect(1);
            }

            // This runs outside the try, so an error while listing subfolders propagates to the
            // caller. A failing subfolder returns false at once and skips its remaining siblings.
            folders = Directory.GetDirectories(folderToZip);
            foreach (string folder in folders)
                if (!ZipDirectory(folder, zipStream, Path.Combine(parentFolderName, Path.GetFileName(folderToZip))))
                    return false;

            return result;
        }

        /// <summary>
        /// Returns false without creating the archive when the folder is missing. The archive file
        /// is created before compression starts, so a run that fails partway still leaves a file
        /// behind. Level 6 sits in the middle of the 0–9 scale.
        /// </summary>
        public static bool ZipDirectory(string folderToZip, string zipedFile, string password)
        {
            bool result = false;

            if (!Directory.Exists(folderToZip))
                return result;

            ZipOutputStream zipStream = new ZipOutputStream(File.Create(zipedFile));
            zipStream.SetLevel(6);
            if (!string.IsNullOrEmpty(password))
                zipStream.Password = password;
            result = ZipDirectory(folderToZip, zipStream, "");
            // Finish writes the zip central directory, which the archive needs to be readable.
            zipStream.Finish();
            zipStream.Close();

            return result;
        }


        public static bool ZipDirectory(string folderToZip, string zipedFile)
        {
            bool result = ZipDirectory(folderToZip, zipedFile, null);
            return result;
        }

        /// <summary>
        /// Reads the source whole, then creates an archive with a single entry named after the
        /// file, without its folder. Returns false when the source is missing or any step throws.
        /// </summary>
        public static bool ZipFile(string fileToZip, string zipedFile, string password)
        {
            bool result = true;

            if (!File.Exists(fileToZip))
            {
                return false;
            }

            ZipOutputStream zipStream = null;
            FileStream fileStream = null;
            ZipEntry ent = null;

            try
            {
                fileStream = File.OpenRead(fileToZip);
                byte[] buffer = new byte[fileStream.Length];
                fileStream.Read(buffer, 0, buffer.Length);
                // The source stream is closed before the variable is reused for the output file,
                // so the finally only has to close the archive stream.
                fileStream.Close();

                fileStream = File.Create(zipedFile);
                zipStream = new ZipOutputStream(fileStream);
                if (!string.IsNullOrEmpty(password))
                    zipStream.Password = password;
                ent = new ZipEntry(Path.GetFileName(fileToZip));
                zipStream.PutNextEntry(ent);
                zipStream.SetLevel(6);

                zipStream.Write(buffer, 0, buffer.Length);
            }
            catch
            {
                result = false;
            }
            finally
            {
                if (zipStream != null)
                {
                    zipStream.Finish();
                    zipStream.Close();
                }
                if (ent != null)
                {
                    ent = null;
                }
                if (fileStream != null)
                {
                    fileStream.Close();
                    fileStream.Dispose();
                }
            }
            GC.Collect();
            GC.Collect(1);

            return result;
        }


        public static bool ZipFile(string fileToZip, string zipedFile)
        {
            bool result = ZipFile(fileToZip, zipedFile, null);
            return result;
        }


        /// <summary>
        /// A path that is neither an existing folder nor an existing file gives false; folders are
        /// checked first.
        /// </summary>
        public static bool Zip(string fileToZip, string zipedFile, string password)
        {
            bool result = false;
            if (Directory.Exists(fileToZip))
                result = ZipDirectory(fileToZip, zipedFile, password);
            else if (File.Exists(fileToZip))
                result = ZipFile(fileToZip, zipedFile, password);

            return result;
        }


        public static bool Zip(string fileToZip, string zipedFile)
        {
            bool result = Zip(fileToZip, zipedFile, null);
            return result;
        }


        /// <summary>
        /// Extracts every entry into zipedFolder, creating that folder if needed. Names use '/'
        /// inside the archive and become '\' paths. An entry ending in '\' becomes a folder, and
        /// any other entry becomes a file, overwritten by File.Create. Returns false when the
        /// archive is missing or any step throws; entries already written stay on disk.
        /// </summary>
        public static bool UnZip(string fileToUnZip, string zipedFolder, string password)
        {
            bool result = true;
            FileStream fileStream = null;
            ZipInputStream zipStream = null;
            ZipEntry ent = null;
            string fileName;

            if (!File.Exists(fileToUnZip))
                return false;

            if (!Directory.Exists(zipedFolder))
            {
                Directory.CreateDirectory(zipedFolder);
            }

            try
            {
                zipStream = new ZipInputStream(File.OpenRead(fileToUnZip));
                if (!string.IsNullOrEmpty(password))
                    zipStream.Password = password;
                while ((ent = zipStream.GetNextEntry()) != null)
                {
                    if (!string.IsNullOrEmpty(ent.Name))
                    {
                        fileName = Path.Combine(zipedFolder, ent.Name);
                        fileName = fileName.Replace('/', '\\');

                        // Entries that would land outside zipedFolder, such as "..\..\x.dll", are
                        // skipped silently rather than failing the whole run.
                        if (!IsInsideFolder(zipedFolder, fileName))
                            continue;

                        if (fileName.EndsWith("\\"))
                        {
                            Directory.CreateDirectory(fileName);
                            continue;
                        }

                        fileStream = File.Create(fileName);
                        int size = 2048;
                        byte[] data = new byte[size];
                        while (true)
                        {
                            // Read returns 0 at the end of the current entry, not of the archive,
                            // so each inner loop copies exactly one entry.
                            size = zipStream.Read(data, 0, data.Length);
                            if (size > 0)
                                fileStream.Write(data, 0, size);
                            else
                                break;
                        }
                        fileStream.Close();

                    }
                }
            }
            catch (Exception ex)
            {
                // The first exception ends the whole extraction, because there is no per-entry
                // catch here as there is in UnZipSomeFiles.
                LogService.Log(ex.Message, ex.StackTrace);
                result = false;
            }
            finally
            {
                if (fileStream != null)
                {
                    fileStream.Close();
                    fileStream.Dispose();
                }
                if (zipStream != null)
                {
                    zipStream.Close();
                    zipStream.Dispose();
                }
                if (ent != null)
                {
                    ent = null;
                }
                GC.Collect();
                GC.Collect(1);
            }
            return result;
        }


        public static bool UnZip(string fileToUnZip, string zipedFolder)
        {
            bool result = UnZip(fileToUnZip, zipedFolder, null);
            return result;
        }



        public static Dictionary<string, string> UnZipSomeFiles(Dictionary<string, string> targetFileNames, string fileToUnZip, string zipedFolder)
        {
            return UnZipSomeFiles(targetFileNames, fileToUnZip, zipedFolder, null);
        }


        /// <summary>
        /// Extracts only entries whose names, with '/' turned into '\', are keys of
        /// targetFileNames, and sets each matching key's value to the full path written. Keys match
        /// exactly, so the key "docs\a.txt" matches the entry "docs/a.txt". Keys with no matching
        /// entry keep their old values. Returns null when the archive is missing or the map is null
        /// or empty; otherwise it returns the same dictionary, changed in place, even after errors.
        /// </summary>
        public static Dictionary<string, string> UnZipSomeFiles(Dictionary<string, string> targetFileNames, string fileToUnZip, string zipedFolder, string password)
        {
            if (!File.Exists(fileToUnZip) || targetFileNames == null || targetFileNames.Count == 0)
                return null;

            bool result = true;
            FileStream fileStream = null;
            ZipInputStream zipStream = null;
            ZipEntry ent = null;
            string fileName;

            if (!Directory.Exists(zipedFolder))
                Directory.CreateDirectory(zipedFolder);

            try
            {
                zipStream = new ZipInputStream(File.OpenRead(fileToUnZip));
                if (!string.IsNullOrEmpty(password))
                    zipStream.Password = password;
                while ((ent = zipStream.GetNextEntry()) != null)
                {
                    // Errors are caught per entry, so a bad entry is logged and the loop moves on
                    // to the next one.
                    try
                    {
                        if (!string.IsNullOrEmpty(ent.Name))
                        {
                            string tempName = ent.Name.Replace('/', '\\');
                            if (!targetFileNames.ContainsKey(tempName))
                            {
                                continue;
                            }

                            fileName = Path.Combine(zipedFolder, ent.Name);
                            fileName = fileName.Replace('/', '\\');

                            if (!IsInsideFolder(zipedFolder, fileName))
                            {
                                continue;
                            }

                            if (fileName.EndsWith("\\"))
                            {
                                Directory.CreateDirectory(fileName);
                                continue;
                            }

                            // Unlike UnZip, this creates the parent folders first, so a target
                            // inside a subfolder is extracted even when the archive has no folder
                            // entry for it.
                            Directory.CreateDirectory(Path.GetDirectoryName(fileName));
                            fileStream = File.Create(fileName);
                            int size = 2048;
                            byte[] data = new byte[size];
                            while (true)
                            {
                                size = zipStream.Read(data, 0, data.Length);
                                if (size > 0)
                                    fileStream.Write(data, 0, size);
                                else
                                    break;
                            }
                            fileStream.Close();

                            // Updated only after the file is fully written and closed, so a key
                            // whose extraction failed keeps its incoming value.
                            targetFileNames[tempName] = fileName;
                        }
                    }
                    catch (Exception e)
                    {
                        LogService.Log(e.Message, e.StackTrace);
                        result = false;
                    }
                }
            }
            catch (Exception ex)
            {
                LogService.Log(ex.Message, ex.StackTrace);
                result = false;
            }
            finally
            {
                if (fileStream != null)
                {
                    fileStream.Close();
                    fileStream.Dispose();
                }
                if (zipStream != null)
                {
                    zipStream.Close();
                    zipStream.Dispose();
                }
                if (ent != null)
                {
                    ent = null;
                }
                GC.Collect();
                GC.Collect(1);
            }

            return targetFileNames;
        }

    }
}
