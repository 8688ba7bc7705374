/*
 * Wraps DotNetZip to build, inspect and unpack zip archives from paths on disk. The creation
 * methods take one file, a directory tree, a list of FileInfo, a list of paths under a root, or an
 * Entry4ZipCollection of files and folders. The last two can encrypt with WinZip AES-256 and
 * return a dictionary of sources that could not be added instead of throwing. Extraction unpacks
 * everything, a name-filtered subset, listed entries to chosen paths, or one entry into a
 * MemoryStream. No state is kept between calls; each archive is opened and disposed within a
 * single call.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Ionic.Zip;

namespace CynoDor.Shared.Tools
{
    /// <summary>
    /// class to make use of DotNetZip
    /// </summary>
    public class Zip
    {
        /// <summary>
        /// a entry to ad to zip
        /// </summary>
        public abstract class Entry4Zip
        {
            /// <summary>
            /// initialize a entry of something to store as zip
            /// </summary>
            /// <param name="sourceName"></param>
            /// <param name="targetName"></param>
            public Entry4Zip(string sourceName, string targetName)
            {
                SourceName = sourceName;
                TargetName = targetName;
            }

            /// <summary>
            /// Name of the file to be zipped
            /// </summary>
            public string SourceName { get; set; }

            /// <summary>
            /// Folder inside the archive when zipping. ExtractFiles instead reads it as the full
            /// output file path on disk.
            /// </summary>
            public string TargetName { get; set; }
        }

        /// <summary>
        /// Marker type: Create with an Entry4ZipCollection adds File4Zip entries as files and
        /// treats every other Entry4Zip as a directory.
        /// </summary>
        public class File4Zip : Entry4Zip
        {
            public File4Zip(string sourceName, string targetName) : base(sourceName, targetName)
            {
            }
        }

        public class Directory4Zip : Entry4Zip
        {
            public Directory4Zip(string sourceName, string targetName) : base(sourceName, targetName)
            {
            }
        }

        /// <summary>
        /// Keys are compared ordinally and case-insensitively, so one path in two casings counts as
        /// a duplicate and Dictionary.Add throws ArgumentException. Create keys by source path,
        /// while ExtractFiles looks entries up by their name as stored in the archive.
        /// </summary>
        public class Entry4ZipCollection : Dictionary<string, Entry4Zip>
        {
            public Entry4ZipCollection() : base(StringComparer.OrdinalIgnoreCase)
            {
            }

            public void AddFile(string sourceName, string targetName)
            {
                Add(sourceName, new File4Zip(sourceName, targetName));
            }

            public void AddFile(string name)
            {
                // An empty target places the file at the archive root, with no folder.
                Add(name, new File4Zip(name, string.Empty));
            }

            public void AddDirectory(string sourceName, string targetName)
            {
                Add(sourceName, new Directory4Zip(sourceName, targetName));
            }

            public void AddDirectory(string name)
            {
                // The source path doubles as the folder name inside the archive.
                Add(name, new Directory4Zip(name, name));
            }
        }

        public static void CreateDirectory(DirectoryInfo directory, DirectoryInfo rootDirectory, string destFileName, bool overwriteDestFile)
        {
            // A missing directory returns without creating or deleting anything.
            if (!directory.Exists) { return; }
            // When the destination is kept, the ZipFile constructor opens the existing archive and
            // the new entries are added to it.
            if (File.Exists(destFileName) && overwriteDestFile)
            {
                File.Delete(destFileName);
            }

            using (ZipFile zip = new ZipFile(destFileName))
            {
                var directoryInZip = String.Empty;
                // With a null rootDirectory the right side is null, the comparison is false, and
                // the tree goes to the archive root. Example: root C:\data\ trims to C:\data (7
                // characters); adding 1 for the separator, directory C:\data\logs gives Remove(0,
                // 8) = logs.
                if (directory.FullName.Length > rootDirectory?.FullName.Length)
                {
                    directoryInZip = directory.FullName.Remove(0, rootDirectory.FullName.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar).Length + 1);
                }

                zip.AddDirectory(directory.FullName, directoryInZip);

                // Zip64 extensions are written only when sizes or counts exceed the classic zip
                // limits.
                zip.UseZip64WhenSaving = Zip64Option.AsNecessary;
                // -1 switches off DotNetZip's parallel deflate, so compression runs on a single
                // thread.
                zip.ParallelDeflateThreshold = -1;
                zip.Save();
            }
        }

        public static void Create(string srcFilename, string zipFileName, bool overwriteZipFile)
        {
            // A missing source file returns without touching the archive.
            if (!File.Exists(srcFilename)) { return; }

            if (File.Exists(zipFileName) && overwriteZipFile)
            {
                File.Delete(zipFileName);
            }

            using (ZipFile zip = new ZipFile(zipFileName))
            {
                // Without a folder argument, DotNetZip stores the file under its own directory
                // path.
                zip.AddFile(srcFilename);
                zip.ParallelDeflateThreshold = -1;
                zip.Save();
            }
        }

        public static void Create(List<FileInfo> srcFiles, string zipFileName, bool overwriteZipFile)
        {
            // A null or empty list returns before the destination is deleted or created.
            if (srcFiles == null || srcFiles.Count <= 0) { return; }

            if (File.Exists(zipFileName) && overwriteZipFile)
            {
                File.Delete(zipFileName);
            }

            using (ZipFile zip = new ZipFile(zipFileName))
            {
                foreach (FileInfo file in srcFiles)
                {
                    // Missing files are skipped without notice. The empty folder argument puts
                    // every file at the archive root.
                    if (file.Exists)
                    {
                        zip.AddFile(file.FullName, "");
                    }
                }
                zip.ParallelDeflateThreshold = -1;
                zip.Save();
            }
        }

        /// <summary>
        /// create zip-file from given list
        /// </summary>
        /// <param name="filesToZip">list of files</param>
        /// <param name="zipFileName">result zip-file</param>
        /// <param name="password">set a password for zip-file or set null for none password</param>
        /// <param name="overwriteZipFile"></param>
        /// <returns>files that cannot be added</returns>
        public static Dictionary<string, Exception> Create(Entry4ZipCollection filesToZip, string zipFileName, string password, bool overwriteZipFile)
        {
            // Keys are source paths. Values are either a new FileNotFoundException for a missing
            // source or the exception thrown while adding the entry.
            var cannotCreateFiles = new Dictionary<string, Exception>(StringComparer.OrdinalIgnoreCase);

            if (overwriteZipFile && File.Exists(zipFileName))
            {
                File.Delete(zipFileName);
            }

            using (ZipFile zip = new ZipFile(zipFileName))
            {
                // Password and Encryption are set before any entry is added, because DotNetZip
                // applies them to entries as they are added. A null or empty password leaves the
                // archive unencrypted.
                if (!string.IsNullOrEmpty(password))
                {
                    zip.Password = password;
                    zip.Encryption = EncryptionAlgorithm.WinZipAes256;
                }

                foreach (var entry in filesToZip.Values)
                {
                    // A failing entry is recorded and the loop goes on, so the archive is still
                    // saved with the remaining entries.
                    try
                    {
                        if (entry is File4Zip)
                        {
                            if (File.Exists(entry.SourceName))
                            {
                                zip.AddFile(entry.SourceName, entry.TargetName);
                            }
                            else
                            {
                                cannotCreateFiles.Add(entry.SourceName, new FileNotFoundException());
                            }
                        }
                        else
                        {
                            // Any entry that is not a File4Zip is handled as a directory.
                            if (Directory.Exists(entry.SourceName))
                            {
                                zip.AddDirectory(entry.SourceName, entry.TargetName);
                            }
                            else
                            {
                                cannotCreateFiles.Add(entry.SourceName, new FileNotFoundException());
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        cannotCreateFiles.Add(entry.SourceName, e);
                    }
                }

                zip.UseZip64WhenSaving = Zip64Option.AsNecessary;
                zip.ParallelDeflateThreshold = -1;
                zip.Save();
            }

            return cannotCreateFiles;
        }


        /// <summary>
        /// create zip-file from given list of files
        /// </summary>
        /// <param name="files"></param>
        /// <param name="rootDirectory"></param>
        /// <param name="zipFileName"></param>
        /// <param name="overwriteZipFile"></param>
        /// <returns></returns>
        public static Dictionary<string, Exception> Create(List<string> files, string rootDirectory, string zipFileName, bool overwriteZipFile)
        {
            // Same as the password overload, with null for no encryption.
            var cannotCreateFiles = Create(files, rootDirectory, zipFileName, overwriteZipFile, null);
            return cannotCreateFiles;
        }

        /// <summary>
        /// create zip-file from given list
        /// </summary>
        /// <param name="files">list of files</param>
        /// <param name="zipFileName">result zip-file</param>
        /// <param name="password">set a password for zip-file or set null for none password</param>
        /// <param name="overwriteZipFile"></param>
        /// <returns>files that cannot be added</returns>
        public static Dictionary<string, Exception> Create(List<string> files, string rootDirectory, string zipFileName, bool overwriteZipFile, string password)
        {
            var cannotCreateFiles = new Dictionary<string, Exception>(StringComparer.OrdinalIgnoreCase);

            // A null or empty list returns the empty dictionary before the archive is deleted or
            // created.
            if (files == null || files.Count <= 0) { return cannotCreateFiles; }

            if (File.Exists(zipFileName) && overwriteZipFile)
            {
                File.Delete(zipFileName);
            }

            using (ZipFile zip = new ZipFile(zipFileName))
            {
                if (!string.IsNullOrEmpty(password))
                {
                    zip.Password = password;
                    zip.Encryption = EncryptionAlgorithm.WinZipAes256;
                }

                foreach (string f in files)
                {
                    try
                    {
                        if (File.Exists(f))
                        {
                            // The first rootDirectory.Length characters are dropped and only the
                            // folder part is kept. Example: root C:\src\ (7 characters) and file
                            // C:\src\a\b.txt leave a\b.txt, which gives folder a. A path shorter
                            // than the root makes Remove throw, and the catch records that path.
                            string folderInZip = Path.GetDirectoryName(f.Remove(0, rootDirectory.Length));
                            zip.AddFile(f, folderInZip);
                        }
                        else
                        {
                            cannotCreateFiles.Add(f, new FileNotFoundException());
                        }
                    }
                    catch (Exception e)
                    {
                        cannotCreateFiles.Add(f, e);
                    }
                }
                zip.UseZip64WhenSaving = Zip64Option.AsNecessary;
                zip.ParallelDeflateThreshold = -1;
                zip.Save();
            }

            return cannotCreateFiles;

        }

        public static string Extract(string fileName, string targetDirectory)
        {
            // Existing files are overwritten by default.
            var result = Extract(fileName, targetDirectory, true);
            return result;
        }

        public static string Extract(string fileName, string targetDirectory, bool overwrite)
        {
            // A missing archive returns an empty string and extracts nothing.
            if (!File.Exists(fileName)) { return ""; }

            ExtractExistingFileAction extractAction = (overwrite == false ? ExtractExistingFileAction.DoNotOverwrite : ExtractExistingFileAction.OverwriteSilently);
            using (StringWriter sw = new StringWriter())
            {
                using (ZipFile zip = ZipFile.Read(fileName))
                {
                    // The status lines DotNetZip writes during extraction are captured and
                    // returned as the result text.
                    zip.StatusMessageTextWriter = sw;
                    zip.ExtractAll(targetDirectory, extractAction);
                    return sw.ToString();
                }
            }
        }

        public static List<string> Extract(string zipfileName, string fileFilter, string directoryInZipFilter, string targetDirectory, bool overwrite, bool breakOnError)
        {
            List<string> extractedFiles = new List<string>();

            ExtractExistingFileAction extractActions = (overwrite == false ? ExtractExistingFileAction.DoNotOverwrite : ExtractExistingFileAction.OverwriteSilently);

            // An empty filter selects every entry.
            if (string.IsNullOrEmpty(fileFilter))
            {
                fileFilter = "*";
            }

            using (ZipFile zip = new ZipFile(zipfileName))
            {
                // The name= expression matches entry names against the wildcard pattern. The null
                // folder argument searches the whole archive.
                var zipEntryCollection = zip.SelectEntries("name=" + fileFilter, null);

                foreach (ZipEntry zipEntry in zipEntryCollection)
                {
                    // Stored names use forward slashes. Converting them lets the prefix test and
                    // the Path calls work with Windows separators.
                    string fileinzip_FP = zipEntry.FileName.Replace("/", "\\");

                    if (!string.IsNullOrEmpty(directoryInZipFilter))
                    {
                        // Case-insensitive prefix test, so the filter uses backslashes. For
                        // example, docs\ keeps docs\a.txt.
                        if (!fileinzip_FP.ToLower().StartsWith(directoryInZipFilter.ToLower()))
                        {
                            continue;
                        }
                    }

                    try
                    {
                        // ? is a one-character wildcard in the selection expression. Replacing
                        // spaces keeps the expression free of spaces while it still matches the
                        // original name.
                        string fileinzip_FP_adjusted = fileinzip_FP.Replace(" ", "?");

                        string outputPath_FP = Path.Combine(targetDirectory, Path.GetDirectoryName(fileinzip_FP));
                        // The entry's output folder is created before the entry is extracted.
                        CreateDirectory(outputPath_FP);
                        zip.ExtractSelectedEntries("name=" + fileinzip_FP_adjusted, null, targetDirectory, extractActions);

                        // The result holds the expected output path, built from targetDirectory
                        // and the entry name.
                        extractedFiles.Add(Path.Combine(targetDirectory, zipEntry.FileName.Replace("/", "\\")));
                    }
                    catch
                    {
                        // Without breakOnError, a failed entry is skipped and left out of the
                        // result.
                        if (breakOnError)
                        {
                            throw;
                        }
                    }
                }
            }

            return extractedFiles;
        }

        public static List<string> ExtractFiles(string zipfileName, Entry4ZipCollection fileList, string password, bool overwrite, bool breakOnError)
        {
            List<string> extractedFiles = new List<string>();
            using (ZipFile zip = new ZipFile(zipfileName))
            {
                string fileToExtract = string.Empty;
                // Each archive entry's stored name, with forward slashes, is looked up in
                // fileList. Entries not listed are skipped.
                foreach (ZipEntry zipEntry in zip)
                {
                    try
                    {
                        if (!fileList.ContainsKey(zipEntry.FileName))
                        {
                            continue;
                        }
                        // Here TargetName is the full output file path.
                        fileToExtract = fileList[zipEntry.FileName].TargetName;
                        // When overwrite is false, an existing target is kept and the entry is not
                        // extracted.
                        if (overwrite || !File.Exists(fileToExtract))
                        {
                            CreateDirectory(Path.GetDirectoryName(fileToExtract));
                            // File.Create truncates an existing target before the entry is written
                            // into it.
                            using (FileStream fs = File.Create(fileToExtract))
                            {
                                zipEntry.ExtractWithPassword(fs, password);
                            }
                        }

                    }
                    catch (Exception)
                    {
                        // The returned list collects the target paths whose extraction threw.
                        // Successful extractions are not added.
                        extractedFiles.Add(fileToExtract);
                        if (breakOnError)
                        {
                            throw;
                        }
                    }
                }

            }
            return extractedFiles;
        }

        public static MemoryStream ExtractAsStream(string zipFilename, string fileToZip, string password)
        {
            using (var archive = ZipFile.Read(zipFilename))
            {
                // The whole stored name is matched case-insensitively, so entries inside folders
                // need forward slashes in fileToZip. The caller owns the returned stream; null
                // means no entry matched.
                var zipEntry = archive.Entries
                        .Where(entry => entry.FileName.ToLower() == fileToZip.ToLower())
                        .FirstOrDefault();
                if (zipEntry != null)
                {
                    var ms = new MemoryStream();
                    zipEntry.ExtractWithPassword(ms, password);
                    // Rewinds so the caller reads from the first byte.
                    ms.Position = 0;
                    return ms;
                }
            }
            return null;
        }


        /// <summary>
        /// check password for zip-file, uses the first encrypted file entry
        /// </summary>
        /// <param name="zipFilename"></param>
        /// <param name="password"></param>
        /// <returns>true, if password is correct</returns>
        public static bool CheckPassword(string zipFilename, string password)
        {
            // A trial extraction of the first encrypted file entry decides the result. Any
            // exception, whether from reading the archive or from a wrong password, yields false.
            // An archive with no encrypted file entries yields true for any password.
            try
            {
                using (var archive = ZipFile.Read(zipFilename))
                {
                    var zipEntry = archive.Entries
                    .Where(entry => !entry.IsDirectory && entry.UsesEncryption)
                    .FirstOrDefault();

                    if (zipEntry != null)
                    {
                        var ms = new MemoryStream();
                        zipEntry.ExtractWithPassword(ms, password);
                        return true;
                    }
                }

                return true;
            }
            catch (Exception)
            {
            }

            return false;
        }

        /// <summary>
        /// get all filenames in a zip-file
        /// </summary>
        /// <param name="zipFilename"></param>
        /// <returns></returns>
        public static List<string> GetAllFilenames(string zipFilename)
        {
            // x => true keeps every non-directory entry.
            var result = GetFilenames(zipFilename, x => true).ToList();
            return result;
        }

        /// <summary>
        /// get all filenames in a zip-file where files match filter
        /// </summary>
        /// <param name="zipFilename"></param>
        /// <param name="filter"></param>
        /// <returns></returns>
        public static IEnumerable<string> GetFilenames(string zipFilename, Func<string, bool> filter)
        {
            using (var archive = ZipFile.Read(zipFilename))
            {
                // Directory entries are removed before the caller's filter sees the names.
                return archive
                    .Where(e => !e.IsDirectory)
                    .Select(e => e.FileName)
                    .Where(filter);
            }
        }

        public static bool UsesEncryption(string zipFilename)
        {
            using (var archive = ZipFile.Read(zipFilename))
            {
                // True when at least one entry, file or directory, is encrypted.
                return archive
                    .Any(e => e.UsesEncryption);
            }
        }

        public static bool IsFileExistingInZip(string zipFilename, string filename)
        {
            // An empty archive name returns false. Backslashes in filename become forward slashes
            // to match stored names, and the comparison ignores case.
            if (string.IsNullOrEmpty(zipFilename)) { return false; }
            using (ZipFile zip = new ZipFile(zipFilename))
            {
                var zipEntry = zip.Entries
                        .Where(entry => entry.FileName.ToLower() == filename.Replace("\\", "/").ToLower())
                        .FirstOrDefault();
                return zipEntry != null;
            }
        }

        public static void AddFile(string zipFilename, string filename)
        {
            if (string.IsNullOrEmpty(filename) || !File.Exists(filename)) { return; }
            if (string.IsNullOrEmpty(zipFilename)) { return; }
            using (ZipFile zip = new ZipFile(zipFilename))
            {
                // Only the bare file name is compared, so only entries stored at the archive root
                // match.
                var zipEntry = zip.Entries
                        .Where(entry => entry.FileName.ToLower() == Path.GetFileName(filename).ToLower())
                        .FirstOrDefault();
                // UpdateFile replaces the entry of that name. AddFile is used only when no such
                // entry exists, since ZipFile rejects a second entry with the same name.
                if (zipEntry != null)
                {
                    zip.UpdateFile(filename, ".");
                }
                else
                {
                    zip.AddFile(filename, ".");
                }

                zip.UseZip64WhenSaving = Zip64Option.AsNecessary;
                zip.ParallelDeflateThreshold = -1;
                zip.Save();
            }
        }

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


    }
}
