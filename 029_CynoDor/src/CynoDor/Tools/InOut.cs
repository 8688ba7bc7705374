using System;

using System.Collections.Generic;
using System.Linq;
using Microsoft.VisualBasic;
using System.IO;
using System.Threading;

namespace CynoDor.Tools
{
    public class InOut
    {
        public InOut()
        {
        }


        /// <summary>
        /// Erstellt ein Verzeichniss an der angegebenen Pfad
        /// </summary>
        /// <param name="path">Der neu zu erstellende Verzeichnissname</param>
        public static bool CreateDirectory(string path)
        {
            if (!string.IsNullOrEmpty(path))
            {
                DirectoryInfo di;

                if (!Directory.Exists(path))
                {
                    di = new DirectoryInfo(path);
                    if (Directory.Exists(di.Root.ToString()))
                        di.Create();
                    else
                        return false; //Root access not exists
                }

                return true;
            }

            return false;
        }


        /// <summary>
        /// Löscht das im Parameter angegebene File/Datei
        /// </summary>
        /// <param name="fName">Das zu löschende File/Datei mit vollem Pfad</param>
        public static bool FileDelete(string fName)
        {
            if (string.IsNullOrEmpty(fName))
                return false;
            else if (File.Exists(fName))
            {
                File.Delete(fName);
                return true;
            }
            else
                return false;
        }


        /// <summary>
        /// Prüft, ob eine Datei Schreibzugriffsberechtigungen hat und somit 
        /// von der Anwendung geändert werden kann.
        /// </summary>
        /// <param name="fName">Das zu prüfende File/Datei mit vollem Pfad</param>
        public static bool FileIsWriteable(string fName)
        {
            StreamWriter sw = null;
            try
            {
                if (!File.Exists(fName))
                {
                    return false;
                }
                FileInfo fi = new FileInfo(fName);

                if ((fi.Attributes & FileAttributes.ReadOnly) != 0)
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


        /// <summary>
        /// Prüft, ob eine Datei/File auf dem Netzwerk innerhalb der angegebenen Zeit verfügbar ist
        /// </summary>
        /// <param name="milliSeconds">Time in Millisekunden</param>
        /// <param name="fileName">Filename/File inkl. Pfad um Datei zu prüfen</param>
        public static bool FileExistsWithTimeout(int milliSeconds, string fileName)
        {
            System.Diagnostics.Stopwatch stWatch = new System.Diagnostics.Stopwatch();

            Thread t = new Thread(FileExists);

            SpecialFileInfo spFileInfo = new SpecialFileInfo();
            spFileInfo.FileName = fileName;
            t.Start(spFileInfo);

            stWatch.Start();
            while (t.ThreadState == ThreadState.Running && stWatch.ElapsedMilliseconds < milliSeconds)
            {
                System.Threading.Thread.Sleep(100);
            }

            if (t.ThreadState == ThreadState.Running)
            {
                try
                {
                    t.Abort();
                }
                catch (Exception)
                {
                    // Thread was already closed at expiration time
                }
            }

            if (spFileInfo.FunctionCompleted)
                return spFileInfo.Exists;
            else
                return false;
        }
        private static void FileExists(object spFileInfo)
        {
            SpecialFileInfo sFileInfo = (SpecialFileInfo)spFileInfo;
            sFileInfo.Exists = File.Exists(sFileInfo.FileName);
            sFileInfo.FunctionCompleted = true;
        }

        /// <summary>
        /// Bestimmt ob der angegebene Pfad ein Datei oder ein Verzeichniss ist
        /// Hyperlinks, Dateien & Verzeichnisse sind zulässig
        /// </summary>
        /// <param name="strIn">Eingabestring der untersucht werden soll</param>
        public static FileTypeProps GetFileType(string strIn)
        {
            FileTypeProps result;

            if (File.Exists(strIn))
            {
                result.Typ = FileTypeProps.Type.File;
            }
            else if (Directory.Exists(strIn))
            {
                result.Typ = FileTypeProps.Type.Directory;
            }
            else if (RegExp.IsHyperLink(strIn))
            {
                result.Typ = FileTypeProps.Type.Link;
            }
            else if (strIn.StartsWith(@"\\") | Strings.InStr(strIn, @":\", Microsoft.VisualBasic.CompareMethod.Binary) > 0)
            {
                if (Strings.InStr(strIn, ".", Microsoft.VisualBasic.CompareMethod.Binary) > 0 &&
                   (strIn.LastIndexOf('.') == strIn.Length - 4 || strIn.LastIndexOf('.') == strIn.Length - 5))
                {
                    result.Typ = FileTypeProps.Type.File;
                }
                else
                {
                    result.Typ = FileTypeProps.Type.Directory;
                }
            }
            else
            {
                result.Typ = FileTypeProps.Type.Unknown;
            }
            result.FullName = strIn;

            return result;
        }


        /// <summary>
        /// Bestimmt die Größe der Dateien im Verzeichnis
        /// </summary>
        /// <param name="di">DirectoryInfo</param>
        public static string GetFileSize(DirectoryInfo di)
        {
            long size = 0;

            FileInfo[] files = di.GetFiles();
            foreach (FileInfo fi in files)
            {
                size += fi.Length;
            }

            return GetFileSize(size);
        }


        /// <summary>
        /// Bestimmt die Größe der angegebenen Datei
        /// </summary>
        /// <param name="fileName">FileName</param>
        public static string GetFileSize(string fileName)
        {
            if (File.Exists(fileName))
                return GetFileSize(new System.IO.FileInfo(fileName).Length);
            else
                return "";
        }
        


        /// <summary>
        /// Bestimmt die Größe der Datei im FileInfo
        /// </summary>
        /// <param name="fi">FileInfo</param>
        public static string GetFileSize(FileInfo fi)
        {
            return GetFileSize(fi.Length);
        }


        /// <summary>
        /// Bestimmt die benötigt Dateigröße
        /// </summary>
        /// <param name="fInfos">Collection von Dateien</param>
        public static string GetFileSize(IEnumerable<FileInfo> fInfos)
        {
            long size = 0;

            foreach (FileInfo fi in fInfos)
            {
                size += fi.Length;
            }

            return GetFileSize(size);
        }
        

        /// <summary>
        /// Konvertiert die Byte in ein lesbares Format
        /// </summary>
        /// <param name="size">Größe in Bytes</param>
        private static string GetFileSize(long size)
        {
            if (size >= 1073741824)
            {
                return (Strings.FormatNumber(size / 1024d / 1024d / 1024d, 2, TriState.UseDefault, TriState.True, TriState.True)) + " GB";
            }
            else if (size >= 1048576)
            {
                return (Strings.FormatNumber(size / 1024d / 1024d, 2, TriState.UseDefault, TriState.True, TriState.True)) + " MB";
            }
            else if (size >= 1024)
            {
                return (Strings.FormatNumber(size / 1024d, 2, TriState.UseDefault, TriState.True, TriState.True)) + " KB";
            }
            else if (size < 1024)
            {
                return (size.ToString()) + " Bytes";
            }
            else
                return "";
        }


        /// <summary>
        /// return relative file name from a given full filename and the prefix directory name
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="directoryName"></param>
        public static string GetRelativePath(string fileName, string directoryName)
        {
            if (!string.IsNullOrEmpty(fileName) &&
                !string.IsNullOrEmpty(directoryName) &&
                fileName.StartsWith(directoryName, StringComparison.CurrentCultureIgnoreCase))
            {
                if (directoryName.EndsWith(@"\") || directoryName.EndsWith(@"/"))
                {
                    return fileName.Substring(directoryName.Length);
                }
                else if (fileName.Length > directoryName.Length &&
                         (fileName[directoryName.Length] == '\\' || fileName[directoryName.Length] == '/'))
                {
                    return fileName.Substring(directoryName.Length + 1);
                }
                else
                {
                    return fileName;
                }
            }
            else
            {
                return fileName;
            }
        }


        private class SpecialFileInfo
        {
            public string FileName;
            public bool Exists;
            public bool FunctionCompleted;
        }


        public struct FileTypeProps
        {
            public enum Type { Unknown, File, Directory, Link };
            public Type Typ;
            public string FullName;
        }
    }
}
