using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using CynoDor.Shared.Extensions;

namespace CynoDor.Shared.Tools
{
    public class InOut
    {
        private class SpecialFileInfo
        {
            public string FileName;
            public bool Exists;

            public bool FunctionCompleted;
        }

        public class ExclusiveMode : IDisposable
        {
            private string LockFileName { get; set; }

            private StreamWriter LockFile { get; set; }

            public bool Lock(string filename, string lockMessage)
            {
                var message = string.Empty;

                LockFileName = filename;
                if (ExclusiveAccessPossible(ref message))
                {
                    if (LockFile == null && !File.Exists(LockFileName))
                    {
                        LockFile = File.CreateText(LockFileName);
                        LockFile.WriteLine(lockMessage);
                        LockFile.Flush();
                    }
                }

                return LockFile != null;
            }

            public bool ExclusiveAccessPossible(ref string message)
            {
                return ExclusiveAccessPossible(LockFileName, ref message);
            }

            public static bool ExclusiveAccessPossible(string filename, ref string message)
            {
                if (File.Exists(filename))
                {
                    bool deleteFile;
                    try
                    {
                        deleteFile = !TryDeleteFile(filename);
                    }
                    catch (Exception)
                    {
                        deleteFile = true;
                    }

                    if (deleteFile)
                    {
                        using (var filestreamSource = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                        {
                            using (var sr = new StreamReader(filestreamSource))
                            {
                                message = sr.ReadToEnd();
                            }
                        }

                        return false;
                    }
                }

                return true;
            }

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
                }
            }

            public void Dispose()
            {
                Unlock();
            }
        }


        /// <summary>
        /// Sicheres Erstellen eines Ordners
        /// </summary>
        /// <param name="path">Pfad des Ordners</param>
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

            var di = new DirectoryInfo(path);
            if (Directory.Exists(di.Root.ToString()))
            {
                di.Create();
            }
            else
            {
                return false;
            }
            return true;
        }


        public static bool FileDelete(string fName)
        {
            if (string.IsNullOrEmpty(fName) | !File.Exists(fName))
            {
                return false;
            }

            File.Delete(fName);
            return true;
        }


        public static bool FileIsWriteable(string fName)
        {
            StreamWriter sw = null;
            try
            {
                if (!File.Exists(fName))
                {
                    return false;
                }

                var fi = new FileInfo(fName);
                if (Convert.ToBoolean(fi.Attributes & FileAttributes.ReadOnly))
                {
                    return false;
                }

                sw = fi.AppendText();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                if (sw != null)
                {
                    sw.Close();
                }
            }
        }


        public static bool FileExistsWithTimeout(int milliSeconds, string fileName)
        {
            var th = new Stopwatch();
            var t1 = new Thread(FileExists);
            var spFileInfo = new SpecialFileInfo { FileName = fileName };
            t1.Start(spFileInfo);
            th.Start();
            while (t1.ThreadState == System.Threading.ThreadState.Running & th.ElapsedMilliseconds < milliSeconds)
            {
                Thread.Sleep(100);
            }
            if (t1.ThreadState == System.Threading.ThreadState.Running)
            {
                try
                {
                    t1.Abort();
                }
                catch (Exception)
                {
                    // normal. the thread is aborted.
                }
            }
            return spFileInfo.FunctionCompleted ? spFileInfo.Exists : false;
        }


        private static void FileExists(object spFileInfo)
        {
            var fi = (SpecialFileInfo)spFileInfo;
            fi.Exists = File.Exists(fi.FileName);
            fi.FunctionCompleted = true;
        }


        /// <summary>
        /// Ermittelt einen noch nicht vorhandenen Dateinamen
        /// </summary>
        /// <param name="baseName">Name der Datei ohne Erweiterung</param>
        /// <param name="extension">Erweiterung</param>
        public static string GetNextFreeFilename(string baseName, string extension, bool withDate)
        {
            if (string.IsNullOrEmpty(baseName))
            {
                baseName = "Neu";
            }

            var fileName = "";
            int i;
            var dateString = withDate ? DateTime.Now.ToString("_yyyyMMdd") : string.Empty;

            for (i = 0; i >= 0; i++)
            {
                fileName = baseName + dateString + (i != 0 ? string.Format(" ({0})", i) : string.Empty) + "." + extension.TrimStart('.');
                if (!File.Exists(fileName))
                {
                    break;
                }
            }

            return fileName;
        }

        #region Neue Funktionen

        public struct FileTypeProps
        {
            public string FullName;
            public Type Typ;

            public enum Type
            {
                Unknown,
                File,
                Directory,
                Link,
            }

        }


        public static FileTypeProps GetFileType(string strIn)
        {
            var ft = new FileTypeProps();
            if (File.Exists(strIn))
            {
                ft.Typ = FileTypeProps.Type.File;
            }
            else if (Directory.Exists(strIn))
            {
                ft.Typ = FileTypeProps.Type.Directory;
            }
            else if (Regexp.IsHyperLink(strIn))
            {
                ft.Typ = FileTypeProps.Type.Link;
            }
            else if (strIn.StartsWith("\\\\") | strIn.Contains(":\\")) //Windows/Netzwerk-Pfad
            {
                if (strIn.Contains(".") & (strIn.LastIndexOf('.') == strIn.Length - 4 | strIn.LastIndexOf('.') == strIn.Length - 5))
                {
                    // Datein sollten immer Endungen haben
                    ft.Typ = FileTypeProps.Type.File;
                }
                else //Vermutlich Ordner
                {
                    ft.Typ = FileTypeProps.Type.Directory;
                }
            }
            else
            {
                ft.Typ = FileTypeProps.Type.Unknown;
            }
            ft.FullName = strIn;

            //Return Wert 
            return ft;
        }


        /// <summary>
        /// Gibt die Größe eines Verzeichnisses zurück.
        /// </summary>
        /// <param name="di">Directory-Infoobjekt des Verzeichnisses</param>
        public static string GetFileSize(DirectoryInfo di)
        {
            var fileInfos = di.GetFiles();
            long l = fileInfos.Sum(fi => fi.Length);
            var ofs = l.ToSizeText();
            return ofs;
        }


        /// <summary>
        /// Gibt die Größe einer Datei  zurück.
        /// </summary>
        /// <param name="fileName">Dateiname incl. Pfad</param>
        public static string GetFileSize(string fileName)
        {
            return !File.Exists(fileName) ? "" : new FileInfo(fileName).Length.ToSizeText();
        }


        /// <summary>
        /// Gibt die Größe einer Datei  zurück.
        /// </summary>
        /// <param name="fi">Directory-Infoobjekt des Files</param>
        public static string GetFileSize(FileInfo fi)
        {
            var ofs = fi.Length.ToSizeText();
            return ofs;
        }


        /// <summary>
        /// Gibt die Größe einer Datei  zurück.
        /// </summary>
        public static string GetFileSize(System.Collections.Generic.IEnumerable<FileInfo> fInfos)
        {
            var l = fInfos.Sum(fi => fi.Length);
            var ofs = l.ToSizeText();
            return ofs;
        }


        /// <summary>
        /// Gibt den Relativen Pfad einer Datei zu einem Basisordner zurück
        /// </summary>
        /// <param name="fileName">Datei von der der relative Dateiname ermittelt werden soll</param>
        /// <param name="directoryName">Ordner zu dem der relative Dateiname ermittelt werden soll.</param>
        public static string GetRelativePath(string fileName, string directoryName)
        {
            if (string.IsNullOrEmpty(fileName) | string.IsNullOrEmpty(directoryName))
            {
                return fileName;
            }
            if (!fileName.StartsWith(directoryName, StringComparison.CurrentCultureIgnoreCase))

            {
                return fileName;
            }
            if (!directoryName.EndsWith("\\") && !directoryName.EndsWith("/") && fileName.Length > directoryName.Length &&
                fileName[directoryName.Length] != '\\' && fileName[directoryName.Length] != '/')
            {
                return fileName;
            }
            return (directoryName.EndsWith("\\") | directoryName.EndsWith("/") | fileName.Length == directoryName.Length) ?
                fileName.Substring(directoryName.Length) : //es wird nicht die letzte / übersprungen
                fileName.Substring(directoryName.Length + 1);
        }


        /// <summary>
        /// Kopiert eine Datei auf einen neuen Speicherort.
        /// </summary>
        /// <param name="sourceFileName">Quelle - Dateiname incl. Pfad</param>
        /// <param name="destinationFileName">Ziel - Dateiname incl. Pfad</param>
        /// <param name="overwrite">Ist bereits die Destinationdatei vorhanden dann wird Sie überschrieben.</param>
        public static void CopyFile(string sourceFileName, string destinationFileName, bool overwrite)
        {
            CreateDirectory(Path.GetDirectoryName(destinationFileName));
            if (File.Exists(sourceFileName))
            {
                File.Copy(sourceFileName, destinationFileName, overwrite);
            }
        }


        /// <summary>
        /// Kopiert eine Datei auf einen neuen Speicherort.
        /// </summary>
        /// <param name="sourceFileName">Quelle - Dateiname incl. Pfad</param>
        /// <param name="destinationFileName">Ziel - Dateiname incl. Pfad</param>
        /// <param name="overwrite">Ist bereits die Destinationdatei vorhanden dann wird Sie überschrieben.</param>
        /// <param name="readOnly">Attribut von Destinationfile auf ReadOnly setzen?</param>
        public static void CopyFile(string sourceFileName, string destinationFileName, bool overwrite, bool readOnly)
        {
            CopyFile(sourceFileName, destinationFileName, overwrite);
            if (File.Exists(destinationFileName))
            {
                var fileInfo = new FileInfo(destinationFileName);
                if (fileInfo.IsReadOnly != readOnly)
                {
                    fileInfo.IsReadOnly = readOnly;
                }
            }
        }


        /// <summary>
        /// Löscht eine Datei (Exception wird geworfen falls das nicht klappt).
        /// </summary>
        /// <param name="path">Quelle - Dateiname incl. Pfad</param>
        public static bool TryDeleteFile(string path)
        {
            if (File.Exists(path))
            {
                File.Delete(path);
                return !File.Exists(path);
            }
            return true;
        }


        /// <summary>
        /// Löscht eine Datei (Exception wird geworfen falls das nicht klappt).
        /// </summary>
        /// <param name="path">Quelle - Dateiname incl. Pfad</param>
        public static void DeleteFile(string path)
        {
            if (File.Exists(path))
            {
                var fileInfo = new FileInfo(path);
                if (fileInfo.IsReadOnly)
                {
                    fileInfo.IsReadOnly = false;
                }
                File.Delete(path);
            }
        }


        /// <summary>
        /// Löscht ein Verzeichnis.
        /// </summary>
        /// <param name="path">Pfad des Verzeichnisses.</param>
        /// <param name="recursive">Soll Rekursiv gelöscht werden?</param>
        public static void DeleteDirectory(string path, bool recursive)
        {
            if (Directory.Exists(path))
            {
                Directory.Delete(path, recursive);
            }
        }


        /// <summary>
        /// Verschiebt eine Datei aus dem Quell- ins Zielverzeichniss und überschreibt wenn das Ziel bereits vorhanden ist.
        /// </summary>
        /// <param name="sourceFileName">Quelldatei</param>
        /// <param name="destFileName">Zieldatei</param>
        public static void MoveFile(string sourceFileName, string destFileName)
        {
            if (File.Exists(sourceFileName))
            {
                File.Copy(sourceFileName, destFileName, true);
                if (!TryDeleteFile(sourceFileName))
                {
                    File.Copy(destFileName, sourceFileName); // buchstäblich letzter Versuch
                    TryDeleteFile(destFileName);
                }
            }
        }


        /// <summary>
        /// Schreibt den Inhalt einer Variablen als Text in eine Datei.
        /// </summary>
        /// <param name="file">Dateiname</param>
        /// <param name="text">Zu schreibender Inhalt</param>
        /// <param name="append">Schreibmodus</param>
        public static void WriteAllText(string file, string text, bool append)
        {
            WriteAllText(file, text, append, Encoding.UTF8);
        }


        /// <summary>
        /// Schreibt den Inhalt einer Variablen als Text in eine Datei.
        /// </summary>
        /// <param name="file">Dateiname</param>
        /// <param name="text">Zu schreibender Inhalt</param>
        /// <param name="append">Schreibmodus</param>
        /// <param name="codePage">Codepage der Datei</param>
        public static void WriteAllText(string file, string text, bool append, int codePage)
        {
            WriteAllText(file, text, append, Encoding.GetEncoding(codePage));
        }


        /// <summary>
        /// Schreibt den Inhalt einer Variablen als Text in eine Datei.
        /// </summary>
        /// <param name="file">Dateiname</param>
        /// <param name="text">Zu schreibender Inhalt</param>
        /// <param name="append">Schreibmodus</param>
        /// <param name="encoding">Encoding der Datei, falls angegeben und Append=True, wird Encoding der Datei benutzt</param>
        public static void WriteAllText(string file, string text, bool append, Encoding encoding)
        {
            StreamWriter stream = null;
            try
            {
                if (append && File.Exists(file))
                {
                    StreamReader reader = null;
                    try
                    {
                        reader = new StreamReader(file, encoding, true);
                        var data = new char[10];
                        reader.Read(data, 0, 10);
                        encoding = reader.CurrentEncoding;
                    }
                    catch (IOException)
                    {
                    }
                    finally
                    {
                        reader?.Close();
                    }
                }
                stream = new StreamWriter(file, append, encoding);
                stream.Write(text);
            }
            finally
            {
                stream?.Close();
            }
        }


        /// <summary>
        /// Der geschriebene Text wird in das Temp-Verzeichnis unter der angegebenen Datei geschrieben.
        /// </summary>
        /// <param name="fileName">Dateiname</param>
        /// <param name="text">Zu schreibender Text</param>
        public static void WriteAllTextTempPath(string fileName, string text)
        {
            WriteAllText(Path.Combine(Path.GetTempPath(), fileName), text, true);
        }


        /// <summary>
        /// Liest den Inhalt einer Datei in einen String ein.
        /// </summary>
        /// <param name="file">Dateiname der Datei zu lesenden Datei</param>
        /// <returns>Inhalt der Datei als String</returns>
        public static string ReadAllText(string file)
        {
            return File.ReadAllText(file);
        }


        /// <summary>
        /// Liest den Inhalt einer Datei in einen String ein.
        /// </summary>
        /// <param name="file">Dateiname der Datei zu lesenden Datei</param>
        /// <param name="encoding">Zu verwendene Zeichencodierung der Datei</param>
        /// <returns>Inhalt der Datei als String</returns>
        public static string ReadAllText(string file, Encoding encoding)
        {
            return File.ReadAllText(file, encoding);
        }

        #endregion
    }
}
