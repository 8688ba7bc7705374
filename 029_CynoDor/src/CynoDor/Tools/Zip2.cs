/*
 * Wraps the DotNetZip ZipFile type to build, extract and inspect zip archives. Each create method
 * can delete an existing archive first, then opens a ZipFile on the destination name, adds files
 * or folders, and saves. The batch overloads record each failure in a dictionary keyed by source
 * path instead of stopping. Two of the extract methods check entry names with IsWithinDirectory
 * before writing anything. The query methods open the archive with ZipFile.Read, and no state is
 * kept between calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Ionic.Zip;
using System.IO;

namespace CynoDor.Tools
{
    public class Zip2
    {
        /// <summary>
        /// Zips one folder and its contents into destFileName, nested under the folder's path
        /// relative to rootDirectory. With a null root, or a folder no deeper than the root, the
        /// contents go at the archive root. A missing folder does nothing.
        /// </summary>
        public static void CreateDirectory(DirectoryInfo directory, DirectoryInfo rootDirectory, string destFileName, bool overwriteDestFile)
        {
            if (directory.Exists)
            {
                // Without overwrite, the ZipFile constructor reads the existing archive and the
                // folder is added to its entries.
                if (System.IO.File.Exists(destFileName) && overwriteDestFile)
                {
                    System.IO.File.Delete(destFileName);
                }

                using (var zip1 = new ZipFile(destFileName))
                {
                    var subdirectory = string.Empty;

                    if (!Microsoft.VisualBasic.Information.IsNothing(rootDirectory) && directory.FullName.Length > rootDirectory.FullName.Length)
                    {
                        // The +1 also drops the separator after the root, which is left off the
                        // root first. Example: root "C:\data" or "C:\data\" and folder
                        // "C:\data\a\b" give "a\b"; root "C:\" gives "data\a\b".
                        subdirectory = directory.FullName.Remove(0, rootDirectory.FullName.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar).Length + 1);
                    }

                    zip1.AddDirectory(directory.FullName, subdirectory);
                    // Zip64 extensions are written only when sizes or entry counts need them.
                    zip1.UseZip64WhenSaving = Zip64Option.AsNecessary;
                    // A threshold of -1 turns off DotNetZip's parallel deflate, so compression
                    // runs on a single thread.
                    zip1.ParallelDeflateThreshold = -1;
                    zip1.Save();
                }
            }
        }

        /// <summary>
        /// Adds a single file. A missing source returns at once and leaves any existing archive
        /// untouched.
        /// </summary>
        public static void Create(string srcFilename, string zipFileName, bool overwriteZipFile)
        {
            if (System.IO.File.Exists(srcFilename))
            {
                if (System.IO.File.Exists(zipFileName) && overwriteZipFile)
                {
                    System.IO.File.Delete(zipFileName);
                }
                using (var zip1 = new ZipFile(zipFileName))
                {
                    // With no archive path given, DotNetZip uses the file's own directory path as
                    // its folder inside the archive.
                    zip1.AddFile(srcFilename);
                    zip1.ParallelDeflateThreshold = -1;
                    zip1.Save();
                }
            }
        }

        /// <summary>
        /// Puts every listed file at the archive root. Files that no longer exist are skipped
        /// without any report, and a null or empty list does nothing.
        /// </summary>
        public static void Create(List<FileInfo> srcFiles, string zipFileName, bool overwriteZipFile)
        {
            if (srcFiles != null && srcFiles.Count > 0)
            {
                if (System.IO.File.Exists(zipFileName) && overwriteZipFile)
                {
                    System.IO.File.Delete(zipFileName);
                }
                using (var zip1 = new ZipFile(zipFileName))
                {
                    foreach (FileInfo f in srcFiles)
                    {
                        if (f.Exists)
                        {
                            // Two files with the same name collide at the root, and AddFile throws
                            // for the second one; nothing here catches that.
                            zip1.AddFile(f.FullName, "");
                        }
                    }

                    zip1.ParallelDeflateThreshold = -1;
                    zip1.Save();
                }
            }
        }

        /// <summary>
        /// Unlike the list overloads, this runs even for an empty collection, so an archive is
        /// still saved. The result maps each source that could not be added to the exception that
        /// describes why.
        /// </summary>
        public static Dictionary<string, Exception> Create(Entry4ZipCollection filesToZip, string zipFileName, string password, bool overwriteZipFile)
        {
            Dictionary<string, Exception> result = new Dictionary<string, Exception>();

            if (overwriteZipFile && System.IO.File.Exists(zipFileName))
            {
                System.IO.File.Delete(zipFileName);
            }

            using (var zip1 = new ZipFile(zipFileName))
            {
                // A non-empty password applies WinZip AES-256 to the entries added after it is
                // set. That is why it is set before the loop.
                if (!string.IsNullOrEmpty(password))
                {
                    zip1.Password = password;
                    zip1.Encryption = EncryptionAlgorithm.WinZipAes256;
                }

                foreach (Entry4Zip entry in filesToZip.Values)
                {
                    try
                    {
                        // Any entry that is not a File4Zip is handled as a directory.
                        if (entry is File4Zip)
                        {
                            if (System.IO.File.Exists(entry.SourceName))
                            {
                                zip1.AddFile(entry.SourceName, entry.TargetName);
                            }
                            else
                            {
                                // A missing source is recorded rather than thrown, so the
                                // remaining entries are still added.
                                result.Add(entry.SourceName, new FileNotFoundException());
                            }
                        }
                        else
                        {
                            if (System.IO.Directory.Exists(entry.SourceName))
                            {
                                zip1.AddDirectory(entry.SourceName, entry.TargetName);
                            }
                            else
                            {
                                result.Add(entry.SourceName, new FileNotFoundException());
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // Exceptions from AddFile or AddDirectory, such as a name already in the
                        // archive, are recorded and the loop goes on.
                        result.Add(entry.SourceName, ex);
                    }
                }

                zip1.UseZip64WhenSaving = Zip64Option.AsNecessary;
                zip1.ParallelDeflateThreshold = -1;
                zip1.Save();
            }

            return result;
        }

        /// <summary>
        /// Same as the five-argument overload with no password.
        /// </summary>
        public static Dictionary<string, Exception> Create(List<string> files, string rootDirectory, string zipFileName, bool overwriteZipFile)
        {
            return Create(files, rootDirectory, zipFileName, overwriteZipFile, null);
        }

        /// <summary>
        /// Keeps each file's folder structure below rootDirectory. A null or empty list returns an
        /// empty result without touching any archive. A non-empty password encrypts every added
        /// file with WinZip AES-256.
        /// </summary>
        public static Dictionary<string, Exception> Create(List<string> files, string rootDirectory, string zipFileName, bool overwriteZipFile, string password)
        {
            Dictionary<string, Exception> result = new Dictionary<string, Exception>();

            if (files != null && files.Count > 0)
            {
                if (System.IO.File.Exists(zipFileName) && overwriteZipFile)
                {
                    System.IO.File.Delete(zipFileName);
                }
                using (var zip1 = new ZipFile(zipFileName))
                {
                    if (!string.IsNullOrEmpty(password))
                    {
                        zip1.Password = password;
                        zip1.Encryption = EncryptionAlgorithm.WinZipAes256;
                    }

                    foreach (string f in files)
                    {
                        try
                        {
                            if (System.IO.File.Exists(f))
                            {
                                // Each path must start with rootDirectory. A shorter path makes
                                // Remove throw, and that file is recorded as failed. The file keeps
                                // its path below rootDirectory in the archive.
                                string newFileName = f.Remove(0, rootDirectory.Length);
                                // Example: root "C:\data" and file "C:\data\a\b.txt" give
                                // "\a\b.txt", whose directory "\a" becomes the folder in the
                                // archive. With root "C:\data\" the folder is "a".
                                zip1.AddFile(f, Path.GetDirectoryName(newFileName));
                            }
                            else
                            {
                                result.Add(f, new FileNotFoundException());
                            }
                        }
                        catch (Exception ex)
                        {
                            result.Add(f, ex);
                        }
                    }

                    zip1.UseZip64WhenSaving = Zip64Option.AsNecessary;
                    zip1.ParallelDeflateThreshold = -1;
                    zip1.Save();
                }
            }

            return result;
        }

        /// <summary>
        /// Extracts every entry and overwrites existing files.
        /// </summary>
        public static string Extract(string fileName, string targetDirectory)
        {
            return Extract(fileName, targetDirectory, true);
        }

        /// <summary>
        /// Returns the status text DotNetZip writes during extraction, or an empty string when the
        /// archive file does not exist.
        /// </summary>
        public static string Extract(string fileName, string targetDirectory, bool overwrite)
        {
            if (System.IO.File.Exists(fileName))
            {
                ExtractExistingFileAction existingFileAction = overwrite ? ExtractExistingFileAction.OverwriteSilently : ExtractExistingFileAction.DoNotOverwrite;

                using (System.IO.StringWriter statusMessageWriter = new System.IO.StringWriter())
                {
                    using (ZipFile zip = ZipFile.Read(fileName))
                    {
                        // Every entry is checked before any is written. One name that resolves
                        // outside targetDirectory aborts with IOException, and nothing is
                        // extracted.
                        foreach (ZipEntry entry in zip)
                        {
                            if (!IsWithinDirectory(targetDirectory, entry.FileName))
                            {
                                throw new IOException(string.Format("Entry '{0}' would be extracted outside of the target directory.", entry.FileName));
                            }
                        }

                        // The writer is attached only after the check, so it records just the
                        // extraction.
                        zip.StatusMessageTextWriter = statusMessageWriter;
                        zip.ExtractAll(targetDirectory, existingFileAction);

                        return statusMessageWriter.ToString();
                    }
                }
            }
            else
            {
                return "";
            }
        }

        /// <summary>
        /// Extracts entries whose name matches fileFilter and whose path starts, ignoring case,
        /// with directoryInZipFilter. It returns the target paths of the entries it handled. When
        /// breakOnError is false, failing entries are silently left out of the result.
        /// </summary>
        public static List<string> Extract(string zipfileName, string fileFilter, string directoryInZipFilter, string targetDirectory, bool overwrite, bool breakOnError)
        {
            List<string> result = new List<string>();
            
            var existingFileAction = overwrite ? ExtractExistingFileAction.OverwriteSilently : ExtractExistingFileAction.DoNotOverwrite;

            // An empty filter becomes "*", which selects every entry name.
            if (string.IsNullOrEmpty(fileFilter)) fileFilter = "*";

            using (ZipFile zip1 = new ZipFile(zipfileName))
            {
                foreach (ZipEntry entry in zip1.SelectEntries(string.Format("name={0}", fileFilter), null))
                {
                    // Stored names use '/'. They are converted to '\' before the prefix test, so
                    // directoryInZipFilter must use backslashes.
                    string fileName = entry.FileName.Replace("/", "\\");
                    if (string.IsNullOrEmpty(directoryInZipFilter) || fileName.ToLower().StartsWith(directoryInZipFilter.ToLower()))
                    {
                        try
                        {
                            if (!IsWithinDirectory(targetDirectory, fileName))
                            {
                                throw new IOException(string.Format("Entry '{0}' would be extracted outside of the target directory.", entry.FileName));
                            }

                            // Spaces become the single-character wildcard '?' in the selection
                            // criterion. The pattern can therefore also match a name that has
                            // another character at that spot.
                            var subFilename = fileName.Replace(" ", "?");
                            // Creates the entry's folder under targetDirectory before extraction.
                            CreateDirectory(System.IO.Path.Combine(targetDirectory, System.IO.Path.GetDirectoryName(fileName)));
                            zip1.ExtractSelectedEntries(string.Format("name={0}", subFilename), null, targetDirectory, existingFileAction);
                            // The path is recorded even when DoNotOverwrite leaves an existing
                            // file in place.
                            result.Add(System.IO.Path.Combine(targetDirectory, entry.FileName.Replace("/", "\\")));
                        }
                        catch (Exception ex)
                        {
                            if (breakOnError)
                            {
                                throw;
                            }
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Extracts only the entries whose archive name is a key in fileList, writing each one to
        /// that item's TargetName. Returns the target names that failed. Keys must match entry
        /// names exactly, including case and '/' separators.
        /// </summary>
        public static List<string> ExtractFiles(string zipfileName, Entry4ZipCollection fileList, string password, bool overwrite, bool breakOnError)
        {
            List<string> result = new List<string>();

            using (ZipFile zip1 = new ZipFile(zipfileName))
            {
                string filename = string.Empty;
                foreach (ZipEntry entry in zip1)
                {
                    try
                    {
                        if (fileList.ContainsKey(entry.FileName))
                        {
                            filename = fileList[entry.FileName].TargetName;
                            // Without overwrite, existing target files are skipped and not
                            // reported.
                            if (overwrite || !System.IO.File.Exists(filename))
                            {
                                CreateDirectory(System.IO.Path.GetDirectoryName(filename));
                                // File.Create truncates an existing target before the entry is
                                // written into it.
                                using (FileStream fs = System.IO.File.Create(filename))
                                {
                                    entry.ExtractWithPassword(fs, password);
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        result.Add(filename);
                        if (breakOnError)
                        {
                            throw;
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Finds the entry by exact name, ignoring case, with '/' separators as stored in the
        /// archive. Returns its decrypted contents in memory, or null when there is no such entry.
        /// </summary>
        public static MemoryStream ExtractAsStream(string zipFilename, string fileToZip, string password)
        {
            using (ZipFile zip1 = ZipFile.Read(zipFilename))
            {
                ZipEntry e = zip1.Entries.Where(entry => entry.FileName.ToLower() == fileToZip.ToLower()).Select(entry => entry).FirstOrDefault();
                if (!Microsoft.VisualBasic.Information.IsNothing(e))
                {
                    MemoryStream memoryStream = new System.IO.MemoryStream();
                    e.ExtractWithPassword(memoryStream, password);
                    // The caller owns the stream, rewound to its start.
                    memoryStream.Position = 0;
                    return memoryStream;
                }
                else return null;
            }
        }

        /// <summary>
        /// Only the first encrypted file entry is test-extracted. An archive with none counts as a
        /// match, and any exception, including a missing file, gives false.
        /// </summary>
        public static bool CheckPassword(string zipFilename, string password)
        {
            try
            {
                using (ZipFile zip1 = ZipFile.Read(zipFilename))
                {
                    // Directory entries are passed over because they hold no data to decrypt.
                    ZipEntry e = zip1.Entries.Where(entry => !entry.IsDirectory && entry.UsesEncryption).FirstOrDefault();
                    if (!Microsoft.VisualBasic.Information.IsNothing(e))
                    {
                        MemoryStream memoryStream = new System.IO.MemoryStream();
                        // A wrong password makes ExtractWithPassword throw, and the catch turns
                        // that into false.
                        e.ExtractWithPassword(memoryStream, password);
                        return true;
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        /// <summary>
        /// Returns the names of all entries that are not directories.
        /// </summary>
        public static List<string> GetAllFilenames(string zipFilename)
        {
            return Zip2.GetFilenames(zipFilename, x => true).ToList();
        }

        /// <summary>
        /// The filter receives each entry name as stored in the archive, separated by '/'.
        /// Directory entries never reach it.
        /// </summary>
        public static IEnumerable<string> GetFilenames(string zipFilename, Func<string, Boolean> filter)
        {
            IEnumerable<string> result;

            using (ZipFile zf = ZipFile.Read(zipFilename))
            {
                result = ((from e in zf where !e.IsDirectory select e.FileName).Where(filter));
            }

            return result;
        }

        /// <summary>
        /// True when at least one entry, file or directory, is encrypted.
        /// </summary>
        public static Boolean UsesEncryption(string zipFilename)
        {
            Boolean result;

            using (ZipFile zf = ZipFile.Read(zipFilename))
            {
                result = (from e in zf where e.UsesEncryption select e).Count() > 0;
            }

            return result;
        }

        /// <summary>
        /// Backslashes in filename become '/' to match stored names, and case is ignored. Example:
        /// "a\B.txt" matches the entry "A/b.txt".
        /// </summary>
        public static Boolean IsFileExistingInZip(string zipFilename, string filename)
        {
            Boolean result = false;

            using (ZipFile zf = ZipFile.Read(zipFilename))
            {
                result = !(Microsoft.VisualBasic.Information.IsNothing((from entry in zf.Entries.Where(entry => entry.FileName.ToLower() == filename.Replace("\\", "/").ToLower()).Select(entry => entry)
                                                                        select entry).FirstOrDefault()));
            }

            return result;
        }
        #region Private methods

        /// <summary>
        /// Directory.CreateDirectory also creates any missing parent folders.
        /// </summary>
        private static void CreateDirectory(string path)
        {
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }
        }

        /// <summary>
        /// Resolves entryName against baseDirectory and tests whether the result stays under it; an
        /// empty base means the current directory. The added trailing separator stops a sibling
        /// such as "C:\outX" from passing as inside "C:\out". Example: base "C:\out" and entry
        /// "../x.txt" resolve to "C:\x.txt", which fails.
        /// </summary>
        private static bool IsWithinDirectory(string baseDirectory, string entryName)
        {
            string basePath = Path.GetFullPath(string.IsNullOrEmpty(baseDirectory) ? "." : baseDirectory);
            if (!basePath.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                basePath += Path.DirectorySeparatorChar;
            }

            string fullPath = Path.GetFullPath(Path.Combine(basePath, entryName.Replace("/", "\\")));
            return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
        }

        #endregion
    }
}
