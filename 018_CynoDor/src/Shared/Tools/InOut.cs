using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using CynoDor.Shared.Extensions;
using CynoDor.Shared.Utils;

namespace CynoDor.Shared.Tools
{
    /// <summary>
    /// Static file and directory helpers, plus a lock-file class for exclusive access across
    /// processes.
    /// </summary>
    public class InOut
    {
        /// <summary>
        /// Result of GetFileType. The default value has Typ Unknown and FullName null.
        /// </summary>
        public struct FileTypeProps
        {
            public string FullName;
            public Type Typ;

            public enum Type
            {
                Unknown,
                File,
                Directory,
                Link
            }
        }

        #region "Exclusive lockfile access"

        /// <summary>
        /// A ExclusiveMode represents a LockFile
        /// </summary>
        public class ExclusiveMode : IDisposable
        {
            #region "Private properties"

            /// <summary>
            /// Gets or sets the LockFileName on which ExclusiveMode suppose to be synced.
            /// </summary>
            /// <value>The LockFileName.</value>
            private string LockFileName { get; set; }

            /// <summary>
            /// Gets or sets the LockFile which is used to sync access on specific object.
            /// </summary>
            /// <value>The LockFile.</value>
            private StreamWriter LockFile { get; set; }

            #endregion

            /// <summary>
            /// Returns true while this instance holds an open lock file. The file is created only
            /// when this instance holds none and the file does not exist yet. lockMessage becomes
            /// the text that other callers get back as message.
            /// </summary>
            public bool Lock(string filename, string lockMessage)
            {
                var errMsg = string.Empty;
                this.LockFileName = filename;
                if (ExclusiveAccessPossible(ref errMsg))
                {
                    if ((LockFile == null) & !File.Exists(LockFileName))
                    {
                        // The writer stays open until Unlock. While it is open, other callers'
                        // delete probe in ExclusiveAccessPossible fails.
                        LockFile = File.CreateText(LockFileName);
                        LockFile.WriteLine(lockMessage);
                        // Flushing makes the message readable while the writer is still open.
                        LockFile.Flush();
                    }
                }
                return LockFile != null;
            }

            public bool ExclusiveAccessPossible(ref string message)
            {
                return ExclusiveAccessPossible(LockFileName, ref message);
            }

            /// <summary>
            /// Probes by deleting the file. A file that can be deleted counts as stale: it is
            /// removed and the method returns true. A file that cannot be deleted is held by
            /// someone else, so its text goes to message and false is returned. A missing file
            /// returns true and leaves message untouched.
            /// </summary>
            public static bool ExclusiveAccessPossible(string filename, ref string message)
            {
                if (File.Exists(filename))
                {
                    bool existed = true;
                    try
                    {
                        // delete lock-file to check if file is currently used. If a exception occurs, it seems, the lock-file is used.
                        existed = !InOut.TryDeleteFile(filename);
                    }
                    catch (Exception)
                    {
                        existed = true;
                    }

                    if (existed)
                    {
                        // FileShare.ReadWrite lets this read succeed while the owner still has its
                        // writer open.
                        using (var r = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                        {
                            using (var reader = new StreamReader(r))
                            {
                                message = reader.ReadToEnd();
                            }
                        }

                        return false;
                    }
                }

                return true;
            }

            /// <summary>
            /// The writer must be closed before the delete, because its open handle would make the
            /// delete fail. Delete errors are ignored, so Dispose does not throw from here.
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
                    InOut.TryDeleteFile(LockFileName);
                }
                catch (Exception)
                {
                    // ignore any exception during setting exclusive mode
                }
            }

            #region IDisposable Members

            /// <summary>
            /// Releases all resource used by this instance.
            /// </summary>
            public void Dispose()
            {
                this.Unlock();
            }

            #endregion
            
        }

        #endregion

        #region Dataclasses
        /// <summary>
        /// Shared between FileExistsWithTimeout and its worker thread. FunctionCompleted tells
        /// whether Exists was actually set.
        /// </summary>
        private class SpecialFileInfo
        {
            public string FileName;
            public bool Exists;
            public bool FunctionCompleted;
        }

        #endregion

        /// <summary>
        /// Returns false for an empty path or a missing root, such as a drive letter that is not
        /// present. Returns true if the directory exists or was created, including all missing
        /// parents. Exceptions from Create propagate.
        /// </summary>
        public static bool CreateDirectory(string path)
        {
            if (string.IsNullOrEmpty(path))
            {
                return false;
            }
            if (Directory.Exists(path))
            {
                return true;
            }

            var d = new DirectoryInfo(path);
            if (Directory.Exists(d.Root.ToString()))
            {
                d.Create();
            }
            else
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns true only when a file existed and was deleted. For a read-only file, File.Delete
        /// throws instead of returning false.
        /// </summary>
        public static bool FileDelete(string fName)
        {
            var flag = false;
            if (!(string.IsNullOrEmpty(fName)))
            {
                if (File.Exists(fName))
                {
                    File.Delete(fName);
                    flag = true;
                }
            }
            return flag;
        }

        /// <summary>
        /// Opening for append proves write access without changing the content, and the writer is
        /// closed in finally. A missing file or a read-only attribute returns false before any
        /// attempt.
        /// </summary>
        public static bool FileIsWriteable(string fName)
        {
            StreamWriter sWriter = null;
            bool flag;
            try
            {
                if (!File.Exists(fName))
                {
                    return false;
                }


                var objFInfo = new FileInfo(fName);
                if (Convert.ToBoolean(objFInfo.Attributes & FileAttributes.ReadOnly))
                {
                    return false;
                }

                sWriter = objFInfo.AppendText();
                return true;
            }
            catch (Exception)
            {
                flag = false;
            }
            finally
            {
                if (sWriter != null)
                {
                    sWriter.Close();
                }
            }
            return flag;
        }

        /// <summary>
        /// Runs File.Exists on its own thread, so a hanging network path blocks the caller only for
        /// about milliSeconds. A timeout returns false, which looks the same as "not found".
        /// </summary>
        public static bool FileExistsWithTimeout(int milliSeconds, string fileName)
        {
            var timer = new Stopwatch();
            var tCheck = new Thread(FileExists);
            var spFileInfo = new SpecialFileInfo();
            spFileInfo.FileName = fileName;
            tCheck.Start(spFileInfo);
            timer.Start();
            // Polling every 100 ms means the wait can overrun milliSeconds by up to that amount.
            while ((tCheck.ThreadState == System.Threading.ThreadState.Running) & (timer.ElapsedMilliseconds < milliSeconds))
            {
                Thread.Sleep(100);
            }
            if (tCheck.ThreadState == System.Threading.ThreadState.Running)
                try
                {
                    tCheck.Abort();
                }
                catch (Exception)
                {
                }
            // Checking FunctionCompleted keeps an unfinished or aborted check from being read as a
            // result.
            return spFileInfo.FunctionCompleted && (spFileInfo.Exists);
        }

        private static void FileExists(object spFileInfo)
        {
            var spFI = (SpecialFileInfo)spFileInfo;
            spFI.Exists = File.Exists(spFI.FileName);
            spFI.FunctionCompleted = true;
        }

        /// <summary>
        /// Liefert den ersten noch nicht vorhandenen Dateinamen aus Basisname, optionalem Datum und Zähler.
        /// </summary>
        /// <param name="baseName">Der Basisname der Datei</param>
        /// <param name="extension">Die Dateierweiterung</param>
        /// <param name="withDate">Ob das aktuelle Datum angehängt wird</param>
        /// <returns>Der freie Dateiname</returns>
        public static string GetNextFreeFilename(string baseName, string extension, bool withDate)
        {
            // A relative baseName is checked against the current directory. The name is not
            // reserved, so it can be taken before the caller uses it.
            if (string.IsNullOrEmpty(baseName))
            {
                baseName = "Neu";
            }

            var fileName = "";
            var datePart = withDate ? DateTime.Now.ToString("_yyyyMMdd") : string.Empty;

            // Returns the first free name. Example with "Plan" and "pdf" or ".pdf", without date:
            // "Plan.pdf", then "Plan (1).pdf", then "Plan (2).pdf". With withDate set, "_yyyyMMdd"
            // goes before the counter.
            for (var counter = 0; counter >= 0; counter++)
            {
                fileName = baseName + datePart + (counter == 0 ? string.Empty : string.Format(" ({0})", counter)) + "." + extension.TrimStart('.');
                if (!File.Exists(fileName))
                {
                    break;
                }
            }

            return fileName;
        }

        /// <summary>
        /// Ermittelt, ob der übergebene Text eine Datei, ein Verzeichnis oder ein Link ist.
        /// </summary>
        /// <param name="strIn">Der zu prüfende Pfad</param>
        /// <returns>Der Typ und der vollständige Name</returns>
        public static FileTypeProps GetFileType(string strIn)
        {
            // The order matters: an existing file or directory wins, then anything
            // Regexp.IsHyperLink accepts, and only then the guess from the path shape.
            var props = default(FileTypeProps);

            if (File.Exists(strIn))
            {
                props.Typ = FileTypeProps.Type.File;
            }
            else if (Directory.Exists(strIn))
            {
                props.Typ = FileTypeProps.Type.Directory;
            }
            else if (Regexp.IsHyperLink(strIn))
            {
                props.Typ = FileTypeProps.Type.Link;
            }
            else if (strIn.StartsWith("\\\\") | strIn.Contains(":\\"))
            {
                // Example: "C:\Data\map.mxd" has its last dot at Length-4 and counts as a file, as
                // does a four-letter extension at Length-5. "C:\Data\v1.2" counts as a directory.
                if (strIn.Contains(".") & (strIn.LastIndexOf('.') == strIn.Length - 4 | strIn.LastIndexOf('.') == strIn.Length - 5))
                {
                    props.Typ = FileTypeProps.Type.File;
                }
                else
                {
                    props.Typ = FileTypeProps.Type.Directory;
                }
            }
            else
            {
                props.Typ = FileTypeProps.Type.Unknown;
            }

            props.FullName = strIn;
            return props;
        }

        /// <summary>
        /// Read from a file in specific directory. Does not lock the file.
        /// </summary>
        /// <param name="file">The file path to read the text from.</param>
        /// <returns>The read text as string.</returns>
        public static string ReadAllText(string file)
        {
            return File.ReadAllText(file);
        }

        /// <summary>
        /// Read from a file in specific directory after encoding it
        /// </summary>
        /// <param name="file">The file path to read the text from.</param>
        /// <param name="encoding">The encoding.</param>
        /// <returns>
        /// The read text as string.
        /// </returns>
        public static string ReadAllText(string file, Encoding encoding)
        {
            return File.ReadAllText(file, encoding);
        }

        /// <summary>
        /// Write on a file in specific directory by opening it in a blocking mode (exclusively). The file is encoded in UTF 8.
        /// </summary>
        /// <param name="file">The file path to write the text to.</param>
        /// <param name="text">The text to write in the file.</param>
        /// <param name="append">Flag if the text should be written at the end of the file.</param>
        public static void WriteAllText(string file, string text, bool append)
        {
            WriteAllText(file, text, append, Encoding.UTF8);
        }


        /// <summary>
        /// Write on a file in specific directory by opening it in a blocking mode (exclusively).
        /// </summary>
        /// <param name="file">The file path to write the text to.</param>
        /// <param name="text">The text to write in the file.</param>
        /// <param name="append">Flag if the text should be written at the end of the file.</param>
        /// <param name="codePage">The code page of the encoding to use for writing in file.</param>
        public static void WriteAllText(string file, string text, bool append, int codePage)
        {
            WriteAllText(file, text, append, Encoding.GetEncoding(codePage));
        }

        /// <summary>
        /// Write on a file in specific directory by opening it in a blocking mode (exclusively).
        /// </summary>
        /// <param name="file">The file path to write the text to.</param>
        /// <param name="text">The text to write in the file.</param>
        /// <param name="append">Flag if the text should be written at the end of the file.</param>
        /// <param name="encoding">The encoding to use for writing in file.</param>
        public static void WriteAllText(string file, string text, bool append, Encoding encoding)
        {
            StreamWriter swFile = null;
            try
            {
                // The existing file's encoding is detected from its byte order mark.
                // CurrentEncoding is updated only after the first Read, which is why 10 chars are
                // read. Without a mark, or after an IOException, the given encoding stays.
                if (append && File.Exists(file))
                {
                    // Keep encoding of existing file
                    StreamReader swRead = null;
                    try
                    {
                        swRead = new StreamReader(file, encoding, true);
                        var temp = new char[10];
                        swRead.Read(temp, 0, 10);
                        encoding = swRead.CurrentEncoding;
                    }
                    catch (IOException)
                    {

                    }
                    finally
                    {
                        swRead?.Close();
                    }
                }

                // When appending to a non-empty file, StreamWriter writes no byte order mark. With
                // append false, the file is overwritten.
                swFile = new StreamWriter(file, append, encoding);
                swFile.Write(text);
            }
            finally
            {
                swFile?.Close();
            }
        }

        /// <summary>
        /// Write on a file in specific directory of temporary user directory by opening it in a blocking mode (exclusively). The file is encoded in UTF 8.
        /// </summary>
        /// <param name="fileName">The file path to write the text to.</param>
        /// <param name="text">The text to write in the file.</param>
        public static void WriteAllTextTempPath(string fileName, string text)
        {
            // This method always appends.
            WriteAllText(Path.Combine(Path.GetTempPath(), fileName), text, true);
        }

        /// <summary>
        /// Verzeichnisinfos in dem Verzeichnis (Nur in diesem nicht darin befindliche) werden aufsummiert 
        /// </summary>
        /// <param name="di">Das Directory</param>
        /// <returns>Die Größe des Files im Verzeichnis in K/M/G</returns>
        public static string GetFileSize(DirectoryInfo di)
        {
            // Counts only files directly in di, not in subdirectories. The sum is in bytes before
            // ToSizeText.
            return di.GetFiles().Sum(fi => fi.Length).ToSizeText();
        }

        /// <summary>
        /// Die Größe einer Datei in Bytes/Kilo-, Megabytes bzw. Gigabytes (K/M/B)
        /// </summary>
        /// <param name="fileName">Der Dateiname</param>
        /// <returns>Die Größe des Files im Verzeichnis in K/M/G</returns>
        public static string GetFileSize(string fileName)
        {
            // A missing file gives an empty string instead of a size.
            return File.Exists(fileName) ? new FileInfo(fileName).Length.ToSizeText() : "";
        }

        public static string GetFileSize(FileInfo fi)
        {
            return fi.Length.ToSizeText();
        }

        /// <summary>
        /// Liefert die Gesamtgröße der übergebenen FileInfos
        /// </summary>
        /// <param name="fInfos"></param>
        /// <returns></returns>
        public static string GetFileSize(System.Collections.Generic.IEnumerable<FileInfo> fInfos)
        {
            return fInfos.Sum(fi => fi.Length).ToSizeText();
        }

        /// <summary>
        /// Returns the path of the given file relative to the given directoryName
        /// </summary>
        /// <param name="fileName">The file name to make relative.</param>
        /// <param name="directoryName">The fpath used to make the file name a relative one against.</param>
        public static string GetRelativePath(string fileName, string directoryName)
        {
            // Example: "C:\Data\Maps\a.mxd" with "C:\Data" or "C:\Data\" gives "Maps\a.mxd". The
            // prefix test ignores case. Empty input, or a file not under the directory, comes back
            // unchanged.
            if (string.IsNullOrEmpty(fileName) || string.IsNullOrEmpty(directoryName))
            {
                return fileName;
            }
            if (!fileName.StartsWith(directoryName, StringComparison.CurrentCultureIgnoreCase))
            {
                return fileName;
            }

            if (directoryName.EndsWith("\\") || directoryName.EndsWith("/"))
            {
                return fileName.Substring(directoryName.Length);
            }

            if (fileName.Length <= directoryName.Length || (fileName[directoryName.Length] != '\\' && fileName[directoryName.Length] != '/'))
            {
                return fileName;
            }

            return fileName.Substring(directoryName.Length + 1);
        }

        /// <summary>
        /// Kopiert eine Datei und erstell bei Bedarf die notwenldigen Verzeichnisse im Zielpath.
        /// </summary>
        /// <param name="sourceFileName">Quelldatei</param>
        /// <param name="destinationFileName">Zieldatei</param>
        /// <param name="overwrite">Flag für das überschreiben'</param>
        public static void CopyFile(string sourceFileName, string destinationFileName, bool overwrite)
        {
            // The target directory is created even when the source is missing, and a missing
            // source is then skipped without an error.
            CreateDirectory(Path.GetDirectoryName(destinationFileName));

            if (File.Exists(sourceFileName))
                File.Copy(sourceFileName, destinationFileName, overwrite);
        }

        /// <summary>
        /// Kopiert eine Datei und erstell bei Bedarf die notwenldigen Verzeichnisse im Zielpath.
        /// </summary>
        /// <param name="sourceFileName">Quelldatei</param>
        /// <param name="destinationFileName">Zieldatei</param>
        /// <param name="overwrite">Flag für das überschreiben'</param>
        /// <param name="readOnly">Ist die Datei nach dem Kopieren auf Readonly'</param>
        public static void CopyFile(string sourceFileName, string destinationFileName, bool overwrite, bool readOnly)
        {
            CopyFile(sourceFileName, destinationFileName, overwrite);

            if (File.Exists(destinationFileName))
            {
                var fi = new FileInfo(destinationFileName);
                // Applies also to a destination that already existed when the copy was skipped.
                if (fi.IsReadOnly != readOnly)
                    fi.IsReadOnly = readOnly;
            }
        }

        /// <summary>
        /// Tries to delete a file and returns whether it is gone afterwards.
        /// </summary>
        /// <param name="path">Path of File to be deleted</param>
        public static bool TryDeleteFile(string path)
        {
            // A missing file counts as success. A read-only or locked file makes File.Delete throw
            // rather than return false. false comes back only when the file still exists right
            // after Delete.
            if (File.Exists(path))
            {
                File.Delete(path);
                return !File.Exists(path);
            }

            return true;
        }

        /// <summary>
        /// Deletes a file, setting its looking mode.
        /// </summary>
        /// <param name="path">Path of File to be deleted</param>
        public static void DeleteFile(string path)
        {
            if (File.Exists(path))
            {
                var fi = new FileInfo(path);
                // The read-only flag is cleared first because File.Delete refuses read-only files.
                if (fi.IsReadOnly) fi.IsReadOnly = false;

                File.Delete(path);
            }
        }

        /// <summary>
        /// Deletes a directory, setting its looking mode.
        /// </summary>
        /// <param name="path">Path of Directory to be deleted</param>
        /// <param name="recursive">
        /// true to remove directories, subdirectories, and files in path; 
        /// otherwise, false.
        /// </param>
        public static void DeleteDirectory(string path, bool recursive)
        {
            if (Directory.Exists(path))
                Directory.Delete(path, recursive);
        }

        /// <summary>
        /// Moves a file in a secure way.
        /// In order to be sure to move the given file is tries to copy it, then it tries to delete it.
        /// </summary>
        /// <param name="sourceFileName"></param>
        /// <param name="destFileName"></param>
        public static void MoveFile(string sourceFileName, string destFileName)
        {
            if (File.Exists(sourceFileName))
            {
                // The destination is overwritten. The source is deleted only after the copy
                // succeeded, so a failing copy leaves the source in place. A missing source does
                // nothing.
                File.Copy(sourceFileName, destFileName, true);
                if (!TryDeleteFile(sourceFileName))
                {
                    File.Copy(destFileName, sourceFileName);
                    TryDeleteFile(destFileName);
                }
            }
        }
    }
}
