using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using CynoDor.Shared.Extensions;

namespace CynoDor.Shared.Tools
{
  /// <summary>
  /// Static file system helpers. Most of them return quietly on missing input, but exceptions from
  /// the underlying IO calls still propagate.
  /// </summary>
  public class InOut
  {
    /// <summary>
    /// Returns false for an empty path or when the path's root drive or share does not exist.
    /// Returns true if the directory already exists or was created.
    /// </summary>
    public static bool CreateDirectory(string path)
    {
      if (string.IsNullOrEmpty(path))
        return false;
      if (Directory.Exists(path))
        return true;
      DirectoryInfo directoryInfo = new DirectoryInfo(path);
      if (Directory.Exists(directoryInfo.Root.ToString()))
      {
        directoryInfo.Create();
      }
      else
        return false;
      return true;
    }

    public static bool FileDelete(string fName)
    {
      // False for an empty name or a missing file. Exceptions from File.Delete still propagate.
      if (string.IsNullOrEmpty(fName) || !File.Exists(fName))
        return false;
      File.Delete(fName);
      return true;
    }

    /// <summary>
    /// False if the file is missing, read-only, or cannot be opened for appending, for example
    /// because it is locked. Opening it writes nothing.
    /// </summary>
    public static bool FileIsWriteable(string fName)
    {
      StreamWriter streamWriter = null;
      try
      {
        if (!File.Exists(fName))
          return false;
        FileInfo fileInfo = new FileInfo(fName);
        if (Convert.ToBoolean(fileInfo.Attributes & FileAttributes.ReadOnly))
          return false;
        streamWriter = fileInfo.AppendText();
        return true;
      }
      catch (Exception ex)
      {
        return false;
      }
      finally
      {
        if (streamWriter != null)
          streamWriter.Close();
      }
    }

    /// <summary>
    /// Returns a value if the file is existing or not.
    /// Bei einem Aufruf, welcher länger als das Timeout benötigt, wird false zurückgegeben.
    /// </summary>
    /// <param name="milliSeconds">Timeout in Millisekunden</param>
    /// <param name="fileName">Der zu überprüfende Dateiname</param>
    /// <returns>true, wenn die Datei existiert</returns>
    public static bool FileExistsWithTimeout(int milliSeconds, string fileName)
    {
      // The check runs on its own thread so a hanging network path cannot block the caller for
      // much longer than the timeout.
      Stopwatch stopwatch = new Stopwatch();
      Thread thread = new Thread(new ParameterizedThreadStart(InOut.FileExists));
      InOut.SpecialFileInfo data = new InOut.SpecialFileInfo()
      {
        FileName = fileName
      };
      thread.Start((object) data);
      stopwatch.Start();
      // Polls every 100 ms, so the wait rounds up. Example: a 250 ms timeout can wait about 300
      // ms.
      while (thread.ThreadState == System.Threading.ThreadState.Running && stopwatch.ElapsedMilliseconds < (long) milliSeconds)
        Thread.Sleep(100);
      if (thread.ThreadState == System.Threading.ThreadState.Running)
      {
        try
        {
          thread.Abort();
        }
        catch (Exception ex)
        {
        }
      }
      // A check that did not finish in time reads as false, the same as a missing file.
      return data.FunctionCompleted && data.Exists;
    }

    /// <summary>
    /// Prüft ob eine Datei existiert. Für den Aufruf im Multithread
    /// </summary>
    /// <param name="spFileInfo">Special-File-Info mit Dateiname und Rückgabewert File.Exist()</param>
    private static void FileExists(object spFileInfo)
    {
      InOut.SpecialFileInfo specialFileInfo = (InOut.SpecialFileInfo) spFileInfo;
      specialFileInfo.Exists = File.Exists(specialFileInfo.FileName);
      // Set last, so true means Exists already holds the final value.
      specialFileInfo.FunctionCompleted = true;
    }

    /// <summary>
    /// The extension is given without a dot. Example without date: Plan.txt, then Plan (1).txt,
    /// then Plan (2).txt. A relative name is checked against the current directory. The name is
    /// only tested, not reserved.
    /// </summary>
    public static string GetNextFreeFilename(string baseName, string extension, bool withDate)
    {
      if (string.IsNullOrEmpty(baseName))
        baseName = "Neu";
      string fileName = "";
      int count = 0;
      string date;
      if (!withDate)
        date = string.Empty;
      else
        date = DateTime.Now.ToString("_yyyyMMdd");
      while (count >= 0)
      {
        fileName = string.Format("{0}{1}{2}.{3}", (object) baseName, (object) date, count == 0 ? (object) string.Empty : (object) string.Format(" ({0})", (object) count), (object) extension);
        if (!File.Exists(fileName))
          break;
        ++count;
      }
      return fileName;
    }

    /// <summary>
    /// Existing files and directories are recognised on disk first. Anything else is classified
    /// from the text alone.
    /// </summary>
    public static InOut.FileTypeProps GetFileType(string strIn)
    {
      InOut.FileTypeProps fileTypeProps = new InOut.FileTypeProps();
      if (File.Exists(strIn))
        fileTypeProps.Typ = InOut.FileTypeProps.Type.File;
      else if (Directory.Exists(strIn))
        fileTypeProps.Typ = InOut.FileTypeProps.Type.Directory;
      else if (Regexp.IsHyperLink(strIn))
      {
        fileTypeProps.Typ = InOut.FileTypeProps.Type.Link;
      }
      else
      {
        if (strIn.StartsWith("\\\\") || strIn.Contains(":\\"))
        {
          // A local or UNC path counts as a file when its last dot starts a 3 or 4 character
          // extension. Example: C:\a\b.docx is File, C:\a\b.c is Directory.
          if (strIn.Contains(".") && (strIn.LastIndexOf('.') == strIn.Length - 4 || strIn.LastIndexOf('.') == strIn.Length - 5))
            fileTypeProps.Typ = InOut.FileTypeProps.Type.File;
          else
            fileTypeProps.Typ = InOut.FileTypeProps.Type.Directory;
        }
        else
          fileTypeProps.Typ = InOut.FileTypeProps.Type.Unknown;
      }
      fileTypeProps.FullName = strIn;
      return fileTypeProps;
    }

    /// <summary>
    /// Counts only the files directly in the directory, not those in subfolders.
    /// </summary>
    public static string GetFileSize(DirectoryInfo di)
    {
      FileInfo[] files = di.GetFiles();
      return files.Sum<FileInfo>(fi => fi.Length).ToSizeText();
    }

    public static string GetFileSize(string fileName)
    {
      // A missing file gives an empty string, not a zero size.
      if (!File.Exists(fileName))
        return "";
      return new FileInfo(fileName).Length.ToSizeText();
    }

    public static string GetFileSize(FileInfo fi)
    {
      return fi.Length.ToSizeText();
    }

    public static string GetFileSize(IEnumerable<FileInfo> fInfos)
    {
      return fInfos.Sum<FileInfo>(fi => fi.Length).ToSizeText();
    }

    /// <summary>
    /// Prefix match, ignoring case under the current culture. Example: C:\Data\a\b.tab with C:\data
    /// gives a\b.tab. A file outside the directory is returned unchanged.
    /// </summary>
    public static string GetRelativePath(string fileName, string directoryName)
    {
      if (string.IsNullOrEmpty(fileName) || string.IsNullOrEmpty(directoryName) || !fileName.StartsWith(directoryName, StringComparison.CurrentCultureIgnoreCase))
        return fileName;
      if (directoryName.EndsWith("\\") || directoryName.EndsWith("/"))
        return fileName.Substring(directoryName.Length);
      if (fileName.Length <= directoryName.Length || (fileName[directoryName.Length] != '\\' && fileName[directoryName.Length] != '/'))
        return fileName;
      return fileName.Substring(directoryName.Length + 1);
    }

    /// <summary>
    /// Copies an existing file to a new file.
    /// If the File does not exist, no file is created.
    /// This is the same function as "System.IO.File.Copy", but offers additionally the possibility
    /// to copy a file, if the destination folder does not exist.
    /// </summary>
    /// <param name="sourceFileName">Existing File</param>
    /// <param name="destinationFileName">New File</param>
    /// <param name="overwrite">Allows an existing file to be overwritten.</param>
    public static void CopyFile(string sourceFileName, string destinationFileName, bool overwrite)
    {
      // Runs before the source check, so a missing source can still leave behind a created, empty
      // destination folder.
      InOut.CreateDirectory(Path.GetDirectoryName(destinationFileName));
      if (!File.Exists(sourceFileName))
        return;
      File.Copy(sourceFileName, destinationFileName, overwrite);
    }

    /// <summary>
    /// Copies an existing file to a new file.
    /// If the File does not exist, no file is created.
    /// This is the same function as "System.IO.File.Copy", but offers additionally the possibility
    /// to copy a file, if the destination folder does not exist.
    /// </summary>
    /// <param name="sourceFileName">Existing File</param>
    /// <param name="destinationFileName">New File</param>
    /// <param name="overwrite">Allows an existing file to be overwritten.</param>
    /// <param name="readOnly">Destination file is onyl readable</param>
    public static void CopyFile(string sourceFileName, string destinationFileName, bool overwrite, bool readOnly)
    {
      InOut.CopyFile(sourceFileName, destinationFileName, overwrite);
      if (!File.Exists(destinationFileName))
        return;
      FileInfo fileInfo = new FileInfo(destinationFileName);
      // The attribute is only written when it differs.
      if (fileInfo.IsReadOnly == readOnly)
        return;
      fileInfo.IsReadOnly = readOnly;
    }

    /// <summary>
    /// True when the file is gone afterwards, which includes a file that was already missing. A
    /// locked file throws rather than returning false.
    /// </summary>
    public static bool TryDeleteFile(string path)
    {
      if (!File.Exists(path))
        return true;
      File.Delete(path);
      return !File.Exists(path);
    }

    public static void DeleteFile(string path)
    {
      if (!File.Exists(path))
        return;
      FileInfo fileInfo = new FileInfo(path);
      // File.Delete throws on read-only files, so the flag is cleared first.
      if (fileInfo.IsReadOnly)
        fileInfo.IsReadOnly = false;
      File.Delete(path);
    }

    public static void DeleteDirectory(string path, bool recursive)
    {
      if (!Directory.Exists(path))
        return;
      Directory.Delete(path, recursive);
    }

    public static void MoveFile(string sourceFileName, string destFileName)
    {
      if (!File.Exists(sourceFileName))
        return;
      // Copy with overwrite, then delete. An existing destination is replaced, which File.Move on
      // this framework would reject.
      File.Copy(sourceFileName, destFileName, true);
      if (InOut.TryDeleteFile(sourceFileName))
        return;
      File.Copy(destFileName, sourceFileName);
      InOut.TryDeleteFile(destFileName);
    }

    /// <summary>
    /// Liefert einen kompletten String aus einer Datei
    /// </summary>
    /// <param name="file">Pfad zur Textdatei</param>
    /// <returns>Datei-Inhalt</returns>
    public static string ReadAllText(string file)
    {
      return File.ReadAllText(file);
    }

    /// <summary>
    /// Liefert einen kompletten String aus einer Datei
    /// </summary>
    /// <param name="file">Pfad zur Textdatei</param>
    /// <param name="encoding">Codepage des Inhaltes</param>
    /// <returns>Datei-Inhalt</returns>
    public static string ReadAllText(string file, Encoding encoding)
    {
      return File.ReadAllText(file, encoding);
    }

    /// <summary>
    /// Schreibt einen String in eine Datei
    /// </summary>
    /// <param name="file">Pfad zur Datei</param>
    /// <param name="text">Stringausgabe</param>
    /// <param name="append">false=Datei wird überschrieben, true=String wird am Ende vom File ergänzt</param>
    public static void WriteAllText(string file, string text, bool append)
    {
      // Encoding.UTF8 writes a byte order mark at the start of a new file.
      InOut.WriteAllText(file, text, append, Encoding.UTF8);
    }

    /// <summary>
    /// Schreibt einen String in eine Datei
    /// </summary>
    /// <param name="file">Pfad zur Datei</param>
    /// <param name="text">Stringausgabe</param>
    /// <param name="append">false=Datei wird überschrieben, true=String wird am Ende vom File ergänzt</param>
    /// <param name="codePage">Codepage (z.B. 1252 für ANSI)</param>
    public static void WriteAllText(string file, string text, bool append, int codePage)
    {
      InOut.WriteAllText(file, text, append, Encoding.GetEncoding(codePage));
    }

    /// <summary>
    /// Schreibt einen String in eine Datei
    /// </summary>
    /// <param name="file">Pfad zur Datei</param>
    /// <param name="text">Stringausgabe</param>
    /// <param name="append">false=Datei wird überschrieben, true=String wird am Ende vom File ergänzt</param>
    /// <param name="encoding">Encoding des Strings</param>
    public static void WriteAllText(string file, string text, bool append, Encoding encoding)
    {
      StreamWriter streamWriter = null;
      try
      {
        // When appending, the existing file's encoding is detected from its byte order mark so
        // appended text matches. CurrentEncoding is only updated after a first read, hence the
        // 10-character read. On an IOException the given encoding is kept.
        if (append && File.Exists(file))
        {
          StreamReader streamReader = null;
          try
          {
            streamReader = new StreamReader(file, encoding, true);
            streamReader.Read(new char[10], 0, 10);
            encoding = streamReader.CurrentEncoding;
          }
          catch (IOException ex)
          {
          }
          finally
          {
            if (streamReader != null)
              streamReader.Close();
          }
        }
        streamWriter = new StreamWriter(file, append, encoding);
        streamWriter.Write(text);
      }
      finally
      {
        if (streamWriter != null)
          streamWriter.Close();
      }
    }

    public static void WriteAllTextTempPath(string fileName, string text)
    {
      // Always appends, in the user's temp folder.
      InOut.WriteAllText(Path.Combine(Path.GetTempPath(), fileName), text, true);
    }

    /// <summary>
    /// A reference type, so values written by the worker thread land in the object the caller still
    /// holds.
    /// </summary>
    private class SpecialFileInfo
    {
      public string FileName;
      public bool Exists;
      public bool FunctionCompleted;
    }

    /// <summary>
    /// Lock through a lock file. While this instance keeps the file open, other processes cannot
    /// delete it, so they see the lock. Dispose releases it.
    /// </summary>
    public class ExclusiveMode : IDisposable
    {
      public void Dispose()
      {
        this.Unlock();
      }

      private string LockFileName { get; set; }

      private StreamWriter LockFile { get; set; }

      /// <summary>
      /// Lock exclusiv (Open Exclusiv File for current Process)
      /// </summary>
      /// <param name="filename">File for exclusiv Access</param>
      /// <param name="lockMessage">Write a Message in the File</param>
      /// <returns>true, if Lock is successful, false if not.</returns>
      public bool Lock(string filename, string lockMessage)
      {
        string message = string.Empty;
        if (InOut.ExclusiveMode.ExclusiveAccessPossible(filename, ref message))
        {
          this.LockFileName = filename;
          // No new lock file is created if this instance already holds one or the file already
          // exists. Lock returns true only while this instance holds the writer.
          if (this.LockFile == null & !File.Exists(this.LockFileName))
          {
            this.LockFile = File.CreateText(this.LockFileName);
            this.LockFile.WriteLine(lockMessage);
            // Flushed so that other processes can read the message while the file stays open.
            this.LockFile.Flush();
          }
        }
        return this.LockFile != null;
      }

      /// <summary>
      /// Checks, if another Process or Task is locking a File with exclusiv Mode
      /// </summary>
      /// <param name="message">provides the Message to the calling instance</param>
      /// <returns>true, if no one is locking, or the lock file could be deleted.
      /// Wenn true, kann ein Upgrade OHNE Risiko, das fremde Prozesse noch auf diese Gis zugreifen akzeptiert werden.
      /// </returns>
      public bool ExclusiveAccessPossible(ref string message)
      {
        return InOut.ExclusiveMode.ExclusiveAccessPossible(this.LockFileName, ref message);
      }

      /// <summary>
      /// Checks, if a Filelock of an exclusiv locked File exists
      /// </summary>
      /// <param name="message">return all Messages of the exist Lockfile</param>
      /// <returns>true, if no Lockfile exists</returns>
      public static bool ExclusiveAccessPossible(string filename, ref string message)
      {
        // A lock file that can be deleted counts as stale and is removed as a side effect. One
        // that cannot be deleted is held elsewhere, and its text is returned in message.
        if (File.Exists(filename))
        {
          bool isOwner;
          try
          {
            isOwner = !InOut.TryDeleteFile(filename);
          }
          catch (Exception ex)
          {
            isOwner = true;
          }
          if (isOwner)
          {
            // FileShare.ReadWrite is needed because the owner keeps the file open for writing.
            using (FileStream fileStream = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
              using (StreamReader streamReader = new StreamReader(fileStream))
                message = streamReader.ReadToEnd();
            }
            return false;
          }
        }
        return true;
      }

      public void Unlock()
      {
        if (this.LockFile != null)
        {
          // Closed before deleting, because this instance's own open handle would block the
          // delete.
          this.LockFile.Close();
          this.LockFile = null;
        }
        try
        {
          // Errors are ignored so that Unlock, and therefore Dispose, does not throw here.
          InOut.TryDeleteFile(this.LockFileName);
        }
        catch (Exception ex)
        {
        }
      }
    }

    public struct FileTypeProps
    {
      /// <summary>
      /// Vollständiger Pfad der Datei/des Ordners 
      /// z.B: c:\temp\test.txt
      /// </summary>
      public string FullName;
      public InOut.FileTypeProps.Type Typ;

      /// <summary>
      /// Wertigkeit des Dateityps
      /// </summary>
      public enum Type
      {
        Unknown,
        File,
        Directory,
        Link,
      }
    }
  }
}
