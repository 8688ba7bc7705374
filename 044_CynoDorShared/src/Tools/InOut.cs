/*
 * File-system helpers, plus an exclusive mode built on a lock file. ExclusiveMode marks exclusive
 * use by creating a file that holds a message; another caller sees the lock as held when that file
 * exists and cannot be deleted, and reads the message back. The static helpers create directories,
 * test and delete files, pick a free file name, classify a path string, format sizes, compute
 * relative paths, copy and move files, and read or write text while keeping an existing file's
 * encoding on append.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using CynoDor.Shared.Extensions;
using System.Threading;
using System.Diagnostics;

namespace CynoDor.Shared.Tools
{
    public class InOut
    {
        /// <summary>
        /// Shared between FileExistsWithTimeout and its worker thread; FunctionCompleted tells a
        /// finished check apart from one cut off by the timeout.
        /// </summary>
        private class SpecialFileInfo
        {
            public string FileName;
            public bool Exists;
            public bool FunctionCompleted;
        }

        /// <summary>
        /// Dispose releases the lock, so a using block ties the lock's lifetime to a scope.
        /// </summary>
        public class ExclusiveMode : IDisposable
        {
            public void Dispose()
            {
                Unlock();
            }

            private string LockFileName { get; set; }

            private StreamWriter LockFile { get; set; }

            /// <summary>
            /// Returns true only when this instance holds an open lock file. A second call on the
            /// same file keeps the existing writer and still returns true, because LockFile is
            /// already set.
            /// </summary>
            public bool Lock(string filename, string lockMessage)
            {
                string message = string.Empty;

                LockFileName = filename;
                if (ExclusiveAccessPossible(ref message))
                {
                    // The file is created only when no other lock file is left after the check
                    // above; CreateText keeps the writer open, and the open file cannot be deleted
                    // by other callers while the lock lasts.
                    if ((LockFile == null) && (!File.Exists(LockFileName)))
                    {
                        LockFile = File.CreateText(LockFileName);
                        LockFile.WriteLine(lockMessage);
                        LockFile.Flush();
                    }
                }

                return (LockFile != null);
            }

            public bool ExclusiveAccessPossible(ref string message)
            {
                return ExclusiveAccessPossible(LockFileName, ref message);
            }

            /// <summary>
            /// An existing file that can be deleted counts as a stale lock and is removed, giving
            /// true. If deletion fails or throws, the lock counts as held: its text comes back
            /// through message and the result is false. No file means access is possible.
            /// </summary>
            public static bool ExclusiveAccessPossible(string filename, ref string message)
            {
                if (File.Exists(filename))
                {
                    bool isOwner;
                    try
                    {
                        isOwner = !TryDeleteFile(filename);
                    }
                    catch (Exception)
                    {
                        isOwner = true;
                    }
                    if (isOwner)
                    {
                        using (var fs = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                        using (StreamReader sw = new StreamReader(fs))
                        {
                            message = sw.ReadToEnd();
                        }
                        return false;
                    }
                }
                return true;
            }

            /// <summary>
            /// The writer is closed before the delete, because the file cannot be deleted while it
            /// is open. With no lock file name, File.Exists returns false and nothing is deleted;
            /// delete errors are ignored.
            /// </summary>
            public void Unlock()
            {
                if (LockFile != null)
                {
                    LockFile.Close();
                    LockFile = null;
                }

                try
                {
                    TryDeleteFile(LockFileName);
                }
                catch (Exception)
                {
                    // ignored
                }
            }
        }

        public struct FileTypeProps
        {
            /// <summary>
            /// Unknow2, Folder and Hyperlink share the values of Unknown, Directory and Link, so
            /// they compare equal to them; NotExists takes the next value after Link.
            /// </summary>
            public enum Type
            {
                Unknown,
                File,
                Directory,
                Link,
                // names 005's DocumentDLG uses
                Unknow2 = Unknown,
                Folder = Directory,
                Hyperlink = Link,
                // name the record card's document grid (027 BaseDocumentGrid) uses for a missing file
                NotExists
            }

            public string FullName;
            public Type Typ;
        }

        public static bool CreateDirectory(string path)
        {
            if (string.IsNullOrEmpty(path))
                return false;
            try
            {
                if (Directory.Exists(path))
                    return true;

                // A path whose root drive or share does not exist gives false instead of an
                // exception; other errors from Create propagate.
                var Folder = new DirectoryInfo(path);
                if (Directory.Exists(Folder.Root.ToString()))
                {
                    Folder.Create();
                }
                else
                {
                    return false;
                }
                return true;
            }
            catch (Exception)
            {
                throw;
            }
        }

        public static bool FileDelete(string fName)
        {
            if (string.IsNullOrEmpty(fName) || !File.Exists(fName))
                return false;
            File.Delete(fName);
            return true;
        }

        public static bool FileIsWriteable(string fName)
        {
            StreamWriter _temp = null;
            try
            {
                if (!File.Exists(fName))
                    return false;

                var fi = new FileInfo(fName);
                // The read-only attribute is checked first; the append then opens the file for
                // writing without changing its content.
                if (Convert.ToBoolean(fi.Attributes & FileAttributes.ReadOnly))
                    return false;

                _temp = fi.AppendText();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                _temp?.Close();
            }
        }

        /// <summary>
        /// The existence check runs on its own thread, so a slow or unreachable network path blocks
        /// no longer than the timeout, polled every 100 ms. A check still running at the deadline
        /// is aborted and reported as not existing, so false means either missing or unknown.
        /// </summary>
        public static bool FileExistsWithTimeout(int milliSeconds, string fileName)
        {
            var st = new Stopwatch();

            var t = new Thread(FileExists);
            var sfi = new SpecialFileInfo
            {
                FileName = fileName
            };
            t.Start(sfi);
            st.Start();

            while (t.ThreadState == System.Threading.ThreadState.Running & st.ElapsedMilliseconds < milliSeconds)
            {
                Thread.Sleep(100);
            }

            if (t.ThreadState == System.Threading.ThreadState.Running)
                try
                {
                    t.Abort();
                }
                catch (Exception)
                {
                    // ignored
                }

            return (sfi.FunctionCompleted && sfi.Exists);
        }

        private static void FileExists(object spFileInfo)
        {
            SpecialFileInfo sfi = (SpecialFileInfo)spFileInfo;
            sfi.Exists = File.Exists(sfi.FileName);
            sfi.FunctionCompleted = true;
        }

        /// <summary>
        /// Tries the bare name, then " (1)", " (2)" and so on, relative to the current directory
        /// unless baseName holds a path; Report with pdf and a date gives Report_yyyyMMdd.pdf
        /// first, then Report_yyyyMMdd (1).pdf.
        /// </summary>
        public static string GetNextFreeFilename(string baseName, string extension, bool withDate)
        {
            if (string.IsNullOrEmpty(baseName))
                baseName = "Neu";
            var fName = "";
            var count = 0;
            var date = withDate ? DateTime.Now.ToString("_yyyyMMdd") : string.Empty;

            while (count >= 0)
            {
                fName = $"{baseName}{date}{(0 == count ? string.Empty : $" ({count})")}.{extension}";
                if (!File.Exists(fName))
                    break;
                count++;
            }

            return fName;
        }

        public static FileTypeProps GetFileType(string strIn)
        {
            FileTypeProps fti;
            fti = new FileTypeProps();
            // Existing files and directories win; otherwise the string is classified by shape
            // alone, first through Regexp.IsHyperLink, then as a UNC or drive path whose last dot
            // lies 4 or 5 characters from the end. C:\a\clip.mp4 (length 13, dot at 9) is File,
            // while C:\a\x.y (length 8, dot at 6) is Directory.
            if (File.Exists(strIn))
                fti.Typ = FileTypeProps.Type.File;
            else if (Directory.Exists(strIn))
                fti.Typ = FileTypeProps.Type.Directory;
            else if (Regexp.IsHyperLink(strIn))
                fti.Typ = FileTypeProps.Type.Link;
            else if (strIn.StartsWith("\\\\") | strIn.Contains(@":\"))
            {
                //*.XXX oder *.XXXX z.B. mp4 oder  exe
                // alles andere wäre für eine Pfadauswahl reserviert
                if (strIn.Contains(".") &
                    (strIn.LastIndexOf('.') == strIn.Length - 4 | strIn.LastIndexOf('.') == strIn.Length - 5))
                    fti.Typ = FileTypeProps.Type.File;
                else
                    fti.Typ = FileTypeProps.Type.Directory;
            }
            else
                fti.Typ = FileTypeProps.Type.Unknown;

            fti.FullName = strIn;

            return fti;
        }

        public static string GetFileSize(DirectoryInfo di)
        {
            // Sums only the files directly in the directory, not those in subdirectories, before
            // ToSizeText formats the byte count.
            return di.GetFiles().Sum(fi => fi.Length).ToSizeText();
        }

        public static string GetFileSize(string fileName)
        {
            if (!File.Exists(fileName))
                return "";
            var fi = new FileInfo(fileName);
            return fi.Length.ToSizeText();
        }

        public static string GetFileSize(FileInfo fi)
        {
            return fi.Length.ToSizeText();
        }

        public static string GetFileSize(IEnumerable<FileInfo> fInfos)
        {
            return fInfos.Sum(fi => fi.Length).ToSizeText();
        }

        /// <summary>
        /// Strips directoryName from the start of fileName, ignoring case, plus one separator when
        /// directoryName has none at its end. C:\Data with C:\Data\a\b.txt gives a\b.txt; C:\Data
        /// with C:\Database\x matches as a prefix but is not followed by a separator, so the input
        /// comes back unchanged.
        /// </summary>
        public static string GetRelativePath(string fileName, string directoryName)
        {
            if (string.IsNullOrEmpty(fileName) || string.IsNullOrEmpty(directoryName))
                return fileName;
            if (!fileName.StartsWith(directoryName, StringComparison.CurrentCultureIgnoreCase))
                return fileName;

            if (directoryName.EndsWith("\\") || directoryName.EndsWith("/"))
                return fileName.Substring(directoryName.Length);
            else if (fileName.Length > directoryName.Length &&
                     (fileName[directoryName.Length] == '\\' || fileName[directoryName.Length] == '/'))
                return fileName.Substring(directoryName.Length + 1);
            else
                return fileName;
        }

        public static void CopyFile(string sourceFileName, string destinationFileName, bool overwrite)
        {
            // The target directory is created even when the source does not exist; a missing
            // source is then skipped without error.
            CreateDirectory(Path.GetDirectoryName(destinationFileName));

            if (File.Exists(sourceFileName))
                File.Copy(sourceFileName, destinationFileName, overwrite);
        }

        public static void CopyFile(string sourceFileName, string destinationFileName, bool overwrite,
            bool readOnly)
        {
            CopyFile(sourceFileName, destinationFileName, overwrite);
            if (File.Exists(destinationFileName))
            {
                var f = new FileInfo(destinationFileName);
                if (f.IsReadOnly != readOnly)
                    f.IsReadOnly = readOnly;
            }
        }

        /// <summary>
        /// True when the file is gone afterwards, including when it never existed; a failing
        /// File.Delete throws rather than returning false.
        /// </summary>
        public static bool TryDeleteFile(string path)
        {
            if (File.Exists(path))
            {
                File.Delete(path);
                return (!File.Exists(path));
            }
            return true;
        }

        public static void DeleteFile(string path)
        {
            if (File.Exists(path))
            {
                var f = new FileInfo(path);
                // The read-only flag is cleared first because File.Delete refuses read-only files.
                if (f.IsReadOnly)
                    f.IsReadOnly = false;
                File.Delete(path);
            }
        }

        public static void DeleteDirectory(string path, bool recursive)
        {
            if(Directory.Exists(path))
                Directory.Delete(path, recursive);
        }

        public static void MoveFile(string sourceFileName, string destFileName)
        {
            if (File.Exists(sourceFileName))
            {
                // Copies with overwrite, so an existing destination is replaced, and then deletes
                // the source.
                File.Copy(sourceFileName, destFileName, true);
                if (!TryDeleteFile(sourceFileName))
                {
                    File.Copy(destFileName, sourceFileName);
                    TryDeleteFile(destFileName);
                }
            }
        }

        /// <summary>
        /// Öffnet die Datei im Modus encoding=null, detectEncodingFromByteOrderMarks:true
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static string ReadAllText(string file)
        {
            return File.ReadAllText(file);
        }

        public static string ReadAllText(string file, Encoding encoding)
        {
            return File.ReadAllText(file, encoding);
        }

        /// <summary>
        /// schreibt die Datei im UTF8 (mit BOM) und erkennt, wenn die Datei nicht UTF8 geschrieben wurde
        /// UTF8 wird dann bevorzugt
        /// </summary>
        /// <param name="file"></param>
        /// <param name="text"></param>
        /// <param name="append"></param>
        public static void WriteAllText(string file, string text, bool append)
        {
            WriteAllText(file, text, append, Encoding.UTF8);
        }

        public static void WriteAllText(string file, string text, bool append, int codePage)
        {
            WriteAllText(file, text, append, Encoding.GetEncoding(codePage));
        }

        public static void WriteAllText(string file, string text, bool append, Encoding encoding)
        {
            StreamWriter writer = null;
            try
            {

                // On append, the existing file's encoding is detected from its byte order mark by
                // reading a few characters, and the text is written in that encoding so the file
                // stays uniform; a new file, or no append, uses the given encoding.
                if (append && File.Exists(file))
                {
                    //Encoding detection
                    StreamReader reader = null;
                    try
                    {
                        reader = new StreamReader(file, encoding, true);
                        //Stream must be read for encoding to be known.
                        var buffer = new char[10];
                        reader.Read(buffer, 0, 10);

                        encoding = reader.CurrentEncoding;
                    }
                    catch (IOException)
                    {
                        // ignore
                    }
                    finally
                    {
                        reader?.Close();
                    }
                }

                // A new file written with Encoding.UTF8 starts with a byte order mark; appending
                // to an existing file does not add another.
                writer = new StreamWriter(file, append, encoding);
                writer.Write(text);
            }
            finally
            {
                writer?.Close();
            }
        }

        public static void WriteAllTextTempPath(string fileName, string text)
        {
            WriteAllText(Path.Combine(Path.GetTempPath(), fileName), text, true);
        }

    }
}
