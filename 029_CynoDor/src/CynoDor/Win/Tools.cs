/*
 * Static helpers for file-system and registry tasks. GetExePath and GetAppDataPath return folders,
 * or null when the executable is not found or the AGIS folder under the roaming application-data
 * folder cannot be created. BackupFile, RestoreFile and DeleteBackup keep one copy of a file in
 * the temp folder under the same file name. They are built on CopyFile and DeleteFile, which
 * return false without acting when the source is missing. Framework20Exists reads a registry key
 * once and caches the answer in two static fields.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;

namespace CynoDor.Win
{
    /// <summary>
    /// Statische Klasse mit allgemeinen Funktionen für Dateisystem, Registry, etc.
    /// </summary>
    [ComVisible(false)]
    public class Tools
    {
        /// <summary>
        /// Cache for Framework20Exists. The first flag records that the registry was read and the
        /// second holds the result; both are shared by all callers and start as false.
        /// </summary>
        private static bool _framework20Checked;
        private static bool _framework20Exists;

        /// <summary>
        /// Pfad der herausgesucht wird
        /// </summary>
        public static string GetExePath()
        {
            string funcPath;
            if (System.IO.File.Exists(System.Windows.Forms.Application.ExecutablePath))
            {
                funcPath = new System.IO.FileInfo(System.Windows.Forms.Application.ExecutablePath).DirectoryName;
            }
            else
            {
                funcPath = null;
            }
            return funcPath;
        }

        /// <summary>
        /// Einstellungspfad der App
        /// </summary>
        public static string GetAppDataPath()
        {
            // The folder is created if needed. When CreateDirectory reports failure, the method
            // returns null.
            string appPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "AGIS");
            string funcPath;
            if (CynoDor.Tools.InOut.CreateDirectory(appPath))
            {
                funcPath = appPath;
            }
            else
            {
                funcPath = null;
            }

            return funcPath;
        }

        /// <summary>
        /// Erstellt eine Sicherung aller Einstellungen
        /// </summary>
        public static bool BackupFile(string fName)
        {
            if (!System.IO.File.Exists(fName))
            {
                return false;
            }
            else
            {
                System.IO.FileInfo fi = new System.IO.FileInfo(fName);
                // The backup is keyed by file name only, so C:\a\x.ini and D:\b\x.ini share one
                // backup in the temp folder and overwrite each other.
                return CopyFile(fName, Path.Combine(Path.GetTempPath(), fi.Name));
            }
        }

        /// <summary>
        /// Stellt die Sicherung der Einstellungen wieder her
        /// </summary>
        public static bool RestoreFile(string fName)
        {
            if (!System.IO.File.Exists(fName))
            {
                return false;
            }
            else
            {
                System.IO.FileInfo fi = new System.IO.FileInfo(fName);
                // Both the original and its backup must exist. The backup is removed only after
                // CopyFile reports success, so the backup stays in place if the copy does not
                // succeed.
                if (!System.IO.File.Exists(Path.Combine(Path.GetTempPath(), fi.Name)))
                {
                    return false;
                
                }
                else
                {
                    bool returnValue = CopyFile(Path.Combine(Path.GetTempPath(), fi.Name), fName);
                    if (returnValue)
                    {
                        DeleteFile(Path.Combine(Path.GetTempPath(), fi.Name));
                    }
                    return returnValue;
                }
            }
        }

        /// <summary>
        /// Löscht die Sicherung der Einstellungen
        /// </summary>
        public static bool DeleteBackup(string fName)
        {
            if (!System.IO.File.Exists(fName))
            {
                return false;
            }
            else
            {
                System.IO.FileInfo fi = new System.IO.FileInfo(fName);
                if (!System.IO.File.Exists(Path.Combine(Path.GetTempPath(), fi.Name)))
                {
                    return false;
                }
                else
                {
                    return DeleteFile(Path.Combine(Path.GetTempPath(), fi.Name));
                }
            }
        }

        /// <summary>
        /// Löscht eine Datei
        /// </summary>
        public static bool DeleteFile(string fName)
        {
            if (!System.IO.File.Exists(fName))
            {
                return false;
            }
            else
            {
                new System.IO.FileInfo(fName).Delete();
                return true;
            }
        }

        /// <summary>
        /// Kopiert eine Datei
        /// </summary>
        public static bool CopyFile(string fName, string targetPath)
        {
            if (!System.IO.File.Exists(fName))
            {
                return false;
            }
            else
            {
                // An existing target file is overwritten.
                new System.IO.FileInfo(fName).CopyTo(targetPath, true);
                return true;
            }
        }

        /// <summary>
        /// Prüft auf .NET 2.0
        /// </summary>
        public static bool Framework20Exists()
        {
            bool funcValue = default(bool);
            // Only the first call reads the registry. Later calls return the cached value,
            // including a false result when the key was missing.
            if (_framework20Checked)
            {
                funcValue = _framework20Exists;
            }
            else
            {
                _framework20Checked = true;
                Microsoft.Win32.RegistryKey regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\.NETFramework\policy\v2.0");
                if (regKey != null)
                {
                    // The check passes only when the policy key exists and its value named 50727
                    // is the string 50727-50727. A missing value converts to an empty string and
                    // fails the comparison.
                    if (Convert.ToString(regKey.GetValue("50727")) == "50727-50727")
                    {
                        _framework20Exists = true;
                    }
                }
                funcValue = _framework20Exists;
            }
            return funcValue;
        }

    }
}
