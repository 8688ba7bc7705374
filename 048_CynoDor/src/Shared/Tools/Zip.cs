/*
 * Wraps Ionic.Zip (DotNetZip) for building and reading archives. The creators add a folder, a
 * single file, a file list, a path list trimmed by a root, or a mixed collection of file and
 * directory entries, optionally with WinZip AES-256 encryption. They delete the target first only
 * when asked; otherwise the existing archive is opened and added to. The extractors unpack
 * everything, a filtered subset, entries mapped to chosen output paths, or one entry into memory.
 * The bulk and filtered extractors check each entry with IsInsideDirectory and refuse names that
 * would resolve outside the target folder, and every save turns off parallel deflate.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Resources;
using Ionic.Zip;

namespace CynoDor.Shared.Tools
{
    public class Zip
    {

        #region Create

        /// <summary>
        /// Adds the folder tree under a path relative to rootDirectory; a missing folder means no
        /// archive is written.
        /// </summary>
        public static void CreateDirectory(DirectoryInfo directory, DirectoryInfo rootDirectory, string destFileName, bool overwriteDestFile)
        {

            if (!directory.Exists)
                return;

            if (File.Exists(destFileName) && overwriteDestFile)
                File.Delete(destFileName);

            using(ZipFile oZip = new ZipFile(destFileName))
            {
                string targetDirectory = String.Empty;
                // A null root makes this comparison false, so the folder's contents go to the
                // archive root. Otherwise the root prefix and its separator are cut off. Example:
                // C:\data\maps\north under root C:\data or C:\data\ becomes "maps\north".
                if (directory.FullName.Length > rootDirectory?.FullName.Length)
                    targetDirectory = directory.FullName.Remove(0, rootDirectory.FullName.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar).Length + 1);

                oZip.AddDirectory(directory.FullName, targetDirectory);
                // Zip64 is used only when sizes or counts need it, and -1 turns off DotNetZip's
                // parallel deflate for all entries.
                oZip.UseZip64WhenSaving = Zip64Option.AsNecessary;
                oZip.ParallelDeflateThreshold = -1;
                oZip.Save();
            }
        }

        /// <summary>
        /// AddFile without a directory argument keeps the source file's directory path in the entry
        /// name; a missing source leaves any existing archive untouched.
        /// </summary>
        public static void Create(string srcFilename, string zipFileName, bool overwriteZipFile)
        {

            if (!File.Exists(srcFilename))
                return;

            if (File.Exists(zipFileName) && overwriteZipFile)
                File.Delete(zipFileName);

            using (ZipFile oZip = new ZipFile(zipFileName))
            {
                oZip.AddFile(srcFilename);
                oZip.ParallelDeflateThreshold = -1;
                oZip.Save();
            }
        }

        /// <summary>
        /// Each existing file goes to the archive root, so two files with the same name from
        /// different folders get the same entry name. Missing files are skipped without notice, and
        /// a null or empty list writes nothing.
        /// </summary>
        public static void Create(List<FileInfo> srcFiles, string zipFileName, bool overwriteZipFile)
        {
            if (srcFiles == null || srcFiles.Count <= 0)
                return;

            if (File.Exists(zipFileName) && overwriteZipFile)
                File.Delete(zipFileName);

            using (ZipFile oZip = new ZipFile(zipFileName))
            {
                foreach (var file in srcFiles)
                {
                    if (file.Exists)
                        oZip.AddFile(file.FullName, "");
                }

                oZip.ParallelDeflateThreshold = -1;
                oZip.Save();
            }
        }

        /// <summary>
        /// Returns a map from source path to the error for each entry that could not be added; the
        /// archive is still saved with the entries that worked.
        /// </summary>
        public static Dictionary<string, Exception> Create(Entry4ZipCollection filesToZip, string zipFileName, string password, bool overwriteZipFile)
        {
            var error = new Dictionary<string, Exception>(StringComparer.OrdinalIgnoreCase);
            if (overwriteZipFile && File.Exists(zipFileName))
                File.Delete(zipFileName);

            using (ZipFile oZip = new ZipFile(zipFileName))
            {

                // Password and Encryption are set before any entry is added because DotNetZip
                // applies them to entries added afterwards.
                if (!String.IsNullOrEmpty(password))
                {
                    oZip.Password = password;
                    oZip.Encryption = EncryptionAlgorithm.WinZipAes256;
                }

                foreach (var entry in filesToZip.Values)
                {

                    // Each entry has its own try, so one failing source does not stop the rest.
                    try
                    {

                        // Any entry that is not a File4Zip is handled as a directory.
                        if (entry is File4Zip)
                        {
                            // A missing source is recorded under its name as a
                            // FileNotFoundException that carries no path.
                            if (File.Exists(entry.SourceName))
                                oZip.AddFile(entry.SourceName, entry.TargetName);
                            else
                                error.Add(entry.SourceName, new FileNotFoundException());
                        }
                        else
                        {
                            if (Directory.Exists(entry.SourceName))
                                oZip.AddDirectory(entry.SourceName, entry.TargetName);
                            else
                                error.Add(entry.SourceName, new FileNotFoundException());
                        }
                    }
                    catch (Exception exc)
                    {
                        error.Add(entry.SourceName, exc);
                    }


                }

                oZip.UseZip64WhenSaving = Zip64Option.AsNecessary;
                oZip.ParallelDeflateThreshold = -1;
                oZip.Save();
            }

            return error;
        }

        public  static Dictionary<string, Exception> Create(List<string> files, string rootDirectory, string zipFileName, bool overwriteZipFile)
        {
            // A null password means no encryption.
            return Create(files, rootDirectory, zipFileName, overwriteZipFile, null);
        }

        /// <summary>
        /// Each file's folder inside the archive is its path with rootDirectory's length cut from
        /// the front, minus the file name. Example: root C:\data\ and file C:\data\maps\a.txt give
        /// maps\a.txt, which is stored under folder maps. The prefix is cut by length only and is
        /// not compared.
        /// </summary>
        public static Dictionary<string, Exception> Create(List<string> files, string rootDirectory, string zipFileName, bool overwriteZipFile, string password)
        {
            var error = new Dictionary<string, Exception>(StringComparer.OrdinalIgnoreCase);

            // Errors are keyed case-insensitively by the path as given; a null or empty list
            // returns an empty map without touching the archive.
            if (files == null || files.Count <= 0)
                return error;

            if (File.Exists(zipFileName) && overwriteZipFile)
                File.Delete(zipFileName);

            using (ZipFile oZip = new ZipFile(zipFileName))
            {

                if (!String.IsNullOrEmpty(password))
                {
                    oZip.Password = password;
                    oZip.Encryption = EncryptionAlgorithm.WinZipAes256;
                }

                foreach (var file in files)
                {

                    try
                    {
                        if (File.Exists(file))
                        {
                            var targetFile = file.Remove(0, rootDirectory.Length);
                            oZip.AddFile(file, Path.GetDirectoryName(targetFile));
                        }
                        else
                            error.Add(file, new FileNotFoundException());

                    }
                    catch (Exception exc)
                    {
                        error.Add(file, exc);
                    }


                }

                oZip.UseZip64WhenSaving = Zip64Option.AsNecessary;
                oZip.ParallelDeflateThreshold = -1;
                oZip.Save();
            }

            return error;
        }


        /// <summary>
        /// Keys are source names compared case-insensitively, so adding the same name twice, in any
        /// case, throws from Dictionary.Add. AddFile(name) sends the file to the archive root, and
        /// AddDirectory(name) reuses the source path as the folder inside the archive. ExtractFiles
        /// reads the same type the other way round: the key is the stored entry name and TargetName
        /// is the output file path.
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
                Add(name, new File4Zip(name, String.Empty));
            }

            public void AddDirectory(string sourceName, string targetName)
            {
                Add(sourceName, new Directory4Zip(sourceName, targetName));
            }

            public void AddDirectory(string name)
            {
                Add(name, new Directory4Zip(name, name));
            }
        }

        public abstract class Entry4Zip
        {
            public Entry4Zip(string sourceName, string targetName)
            {
                SourceName = sourceName;
                TargetName = targetName;
            }

            public string SourceName { get; set; }
            public string TargetName { get; set; }
        }

        public class File4Zip : Entry4Zip
        {
            public File4Zip(string sourceName, string targetName) : base(sourceName, targetName) { }
        }
        public class Directory4Zip : Entry4Zip
        { public Directory4Zip(string sourceName, string targetName) : base(sourceName, targetName) { }
        }
        #endregion



        #region Extract


        public static string Extract(string fileName, string targetDirectory)
        {
            return Extract(fileName, targetDirectory, true);
        }


        /// <summary>
        /// Returns an empty string when the archive is missing; otherwise it returns the status
        /// text DotNetZip writes while extracting.
        /// </summary>
        public static string Extract(string fileName, string targetDirectory, bool overwrite)
        {

            if (!File.Exists(fileName))
                return "";
            var ewa = (overwrite ? ExtractExistingFileAction.OverwriteSilently : ExtractExistingFileAction.DoNotOverwrite);
            using (StringWriter sw = new StringWriter())
            {
                using (ZipFile zip = ZipFile.Read(fileName))
                {
                    // Every entry is checked before anything is extracted, so one entry whose name
                    // escapes the target folder aborts the call with nothing written.
                    foreach (var entry in zip)
                    {
                        if (!IsInsideDirectory(targetDirectory, entry.FileName.Replace("/", "\\")))
                            throw new IOException(String.Format("Entry '{0}' lies outside the target directory.", entry.FileName));
                    }

                    zip.StatusMessageTextWriter = sw;
                    zip.ExtractAll(targetDirectory, ewa);
                    return sw.ToString();
                }
            }
        }

        /// <summary>
        /// Extracts entries whose name matches fileFilter, a DotNetZip name pattern that defaults
        /// to "*", and whose backslash path starts with directoryInZipFilter, ignoring case.
        /// Returns the output paths of entries that extracted without an exception. With
        /// breakOnError false, failing or escaping entries are skipped silently; otherwise the
        /// first error is rethrown.
        /// </summary>
        public static List<string> Extract(string zipfileName, string fileFilter, string directoryInZipFilter, string targetDirectory, bool overwrite, bool breakOnError)
        {
            List<string> extractedFiles = new List<string>();
            var ewa = (overwrite ? ExtractExistingFileAction.OverwriteSilently : ExtractExistingFileAction.DoNotOverwrite);

            if (String.IsNullOrEmpty(fileFilter))
                fileFilter = "*";

            using (var zip = new ZipFile(zipfileName))
            {
                foreach (var entry in zip.SelectEntries(String.Format("name={0}", fileFilter)))
                {
                    string entryFileName = entry.FileName.Replace("/", "\\");

                    if (String.IsNullOrEmpty(directoryInZipFilter) ||
                        (entryFileName.ToLower().StartsWith(directoryInZipFilter.ToLower())))
                    {
                        try
                        {
                            if (!IsInsideDirectory(targetDirectory, entryFileName))
                                throw new IOException(String.Format("Entry '{0}' lies outside the target directory.", entry.FileName));

                            // Each entry is extracted alone, using its full name as the selection.
                            // Spaces become '?', the single-character wildcard, so the name stays
                            // one token in the selection text; for example "a b.txt" becomes
                            // "a?b.txt".
                            var entryFileName2 = entryFileName.Replace(" ", "?");
                            // Creates the entry's folder first; an entry at the archive root gives
                            // an empty folder name, so Path.Combine returns targetDirectory
                            // itself.
                            CreateDirectory(Path.Combine(targetDirectory, Path.GetDirectoryName(entryFileName)));
                            zip.ExtractSelectedEntries("name=" + entryFileName2, null, targetDirectory, ewa);
                            extractedFiles.Add(Path.Combine(targetDirectory, entry.FileName.Replace("/", "\\")));
                        }
                        catch
                        {
                            if (breakOnError)
                                throw;
                        }

                    }
                }

            }

            return extractedFiles;
        }

        /// <summary>
        /// Writes each stored entry whose name, ignoring case, is a key in fileList to that entry's
        /// TargetName, creating its folder. Existing targets are kept unless overwrite is set, and
        /// entries not in the list are ignored. The returned list holds the target paths whose
        /// extraction threw, which is only reachable when breakOnError is false; files that were
        /// written are not listed.
        /// </summary>
        public static List<string> ExtractFiles(string zipfileName, Entry4ZipCollection fileList, string password, bool overwrite, bool breakOnError)
        {

            List<string> extractedFiles = new List<string>();


            using (var zip = new ZipFile(zipfileName))
            {

                var currentFile = string.Empty;
                foreach (var entry in zip)
                {
                    try
                    {
                        // Keys must match the stored name with forward slashes, such as
                        // "maps/a.txt".
                        if (!fileList.ContainsKey(entry.FileName))
                            continue;

                        currentFile = fileList[entry.FileName].TargetName;
                        if (overwrite || !File.Exists(currentFile))
                        {
                            CreateDirectory(Path.GetDirectoryName(currentFile));
                            // File.Create empties an existing target before the entry is decrypted
                            // into it.
                            using (var stream = File.Create(currentFile))
                            { entry.ExtractWithPassword(stream, password); }
                        }

                    }
                    catch (Exception)
                    {
                        extractedFiles.Add(currentFile);
                        if (breakOnError)
                            throw;
                    }
                }

            }

            return extractedFiles;
        }

        /// <summary>
        /// Matches the stored entry name, with forward slashes, case-insensitively. Returns null if
        /// there is no match. The stream is rewound to its start; the caller owns disposing it.
        /// </summary>
        public static MemoryStream ExtractAsStream(string zipFilename, string fileToZip, string password)
        {
            using (var zip = ZipFile.Read(zipFilename))
            {
                // Names are lowercased on both sides; backslashes in fileToZip are not converted
                // here.
                var entry = zip.Entries.Where(e => e.FileName.ToLower() == fileToZip.ToLower()).FirstOrDefault();
                if (entry != null)
                {
                    MemoryStream stream = new MemoryStream();
                    entry.ExtractWithPassword(stream, password);
                    stream.Position = 0;

                    return stream;
                }
            }
            return null;

        }

        /// <summary>
        /// Only the first encrypted file entry is test-extracted. An archive with none gives true, and
        /// any failure, including an unreadable file, gives false.
        /// </summary>
        public static bool CheckPassword(string zipFilename, string password)
        {
            try
            {
                using (ZipFile zip = ZipFile.Read(zipFilename))
                {

                    var entry = zip.Entries.Where(entry => !entry.IsDirectory && entry.UsesEncryption).FirstOrDefault();

                    if (entry != null)
                    {
                        MemoryStream stream = new MemoryStream();
                        // The bytes are discarded; a wrong password surfaces as an exception from
                        // ExtractWithPassword.
                        entry.ExtractWithPassword(stream, password);
                    }
                }

            }
            catch (Exception)
            {

                return false;
            }

            return true;

        }

        public static List<string> GetAllFilenames(string zipFilename)
        {
            return GetFilenames(zipFilename, f => true).ToList();
        }

        /// <summary>
        /// Yields the stored names, with forward slashes, of non-directory entries that pass
        /// filter.
        /// </summary>
        public static IEnumerable<string> GetFilenames(string zipFilename, Func<string, bool> filter)
        {
            using (var zip = ZipFile.Read(zipFilename))
            {
                return (from e in zip
                       where !e.IsDirectory
                       select e.FileName).Where(filter);
            }

        }

        public static bool UsesEncryption(string zipFilename)
        {
            using (var zip = ZipFile.Read(zipFilename))
            {
                // True if any entry, directories included, is encrypted.
                return (from e in zip where e.UsesEncryption select e).Any();
            }
        }

        #endregion


        /// <summary>
        /// Backslashes in filename become '/' and the full stored name is compared ignoring case;
        /// an empty archive name gives false.
        /// </summary>
        public static bool IsFileExistingInZip(string zipFilename, string filename)
        {

            if (String.IsNullOrEmpty(zipFilename))
                return false;

            using (ZipFile oZip = new ZipFile(zipFilename))
            {
                return oZip.Entries.Where(entry => entry.FileName.ToLower() == filename.Replace("\\", "/").ToLower()).FirstOrDefault() != null;
            }

        }

        /// <summary>
        /// Puts the file at the archive root; if a root entry with the same name exists, ignoring
        /// case, UpdateFile replaces it. The check compares the whole stored name, so a same-named
        /// entry in a subfolder does not count. A missing file or an empty archive name does
        /// nothing.
        /// </summary>
        public static void AddFile(string zipFilename, string filename)
        {

            if (String.IsNullOrEmpty(filename) || !File.Exists(filename))
                return;
            if (String.IsNullOrEmpty(zipFilename))
                return;

            using (ZipFile oZip = new ZipFile(zipFilename))
            {

                if (oZip.Entries.Where(entry => entry.FileName.ToLower() == Path.GetFileName(filename).ToLower()).FirstOrDefault() != null)
                    oZip.UpdateFile(filename, @".");
                else
                    oZip.AddFile(filename, @".");

                oZip.UseZip64WhenSaving = Zip64Option.AsNecessary;
                oZip.ParallelDeflateThreshold = -1;
                oZip.Save();
            }

        }

        private static void CreateDirectory(string path)
        {
            if (!Directory.Exists(path))
                Directory.CreateDirectory(path);
        }

        /// <summary>
        /// Resolves both paths and checks that the result stays under the base; an empty base means
        /// the current directory.
        /// </summary>
        private static bool IsInsideDirectory(string baseDirectory, string relativePath)
        {
            var root = Path.GetFullPath(String.IsNullOrEmpty(baseDirectory) ? "." : baseDirectory);
            // The trailing separator stops a sibling such as C:\outside from passing as inside
            // C:\out.
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()))
                root += Path.DirectorySeparatorChar;

            // GetFullPath resolves "..": with root C:\out\, "..\evil.txt" becomes C:\evil.txt and
            // fails. A rooted entry name replaces root in Path.Combine and is caught the same way.
            var fullPath = Path.GetFullPath(Path.Combine(root, relativePath));
            return fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }
    }
}
