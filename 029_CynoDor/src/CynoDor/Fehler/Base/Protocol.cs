using System;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.IO;
using System.Diagnostics;

namespace CynoDor.Fehler.Base
{
    /// <summary>
    /// Enthaelt Tools zum Protokollieren von Fehlern.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Protocol
    {
        private readonly IApplicationInfo _appInfo;

        /// <summary>
        /// Schreibt einen Eintrag in die Datei CynoDor.Debug.dat im Ordner Log der aktuellen Anwendung.
        /// Für diesen Konstruktor liefert der Pfad des Anwendungsordners (AppDomain.CurrentDomain.BaseDirectory) 
        /// </summary>
        public Protocol(Exception ex, IApplicationInfo appInfo)
            : this(new Info(ex), appInfo)
        {
        }

        /// <summary>
        /// Schreibt einen Eintrag in die Datei CynoDor.Debug.dat im Ordner Log der aktuellen Anwendung.
        /// Für diesen Konstruktor liefert der Pfad des Anwendungsordners (AppDomain.CurrentDomain.BaseDirectory) 
        /// </summary>
        public Protocol(Info info, IApplicationInfo appInfo)
        {
            _appInfo = appInfo;
            // The entry is written during construction; the object is not needed afterwards.
            WriteCynoDorDebugDat(info, appInfo);
        }

        #region " Property ApplicationInfo "

        private IApplicationInfo ApplicationInfo
        {
            get
            {
                return _appInfo;
            }
        }

        #endregion

        #region " Property ProtocolFile "

        /// <summary>
        /// Gibt den Namen der Logdatei zurück.
        /// </summary>
        public string ProtocolFile
        {
            get
            {
                string ProtocolFileRet = null;
                if (ApplicationInfo != null)
                {
                    ProtocolFileRet = Tools.GetLogFileName(ApplicationInfo.LogPath);
                }
                else
                {
                    ProtocolFileRet = Tools.GetLogFileName(CynoDor.My.MyProject.Application.Info.DirectoryPath);
                }
                return ProtocolFileRet;
            }
        }
        #endregion

        #region " Statische Funktionen "

        /// <summary>
        /// Schreibt einen Eintrag in die Datei CynoDor.Debug.dat im Ordner Log der aktuellen Anwendung.
        /// Für diesen Konstruktor liefert der Pfad des Anwendungsordners (AppDomain.CurrentDomain.BaseDirectory) 
        /// </summary>
        public static void Write(Exception ex)
        {
            Write(new Info(ex));
        }

        /// <summary>
        /// Schreibt einen Eintrag in die Datei CynoDor.Debug.dat im Ordner Log der aktuellen Anwendung.
        /// Für diesen Konstruktor liefert der Pfad des Anwendungsordners (AppDomain.CurrentDomain.BaseDirectory) 
        /// </summary>
        public static void Write(Info info)
        {
            Write(info, null);
        }

        /// <summary>
        /// Schreibt einen Eintrag in die Datei CynoDor.Debug.dat im Ordner Log der aktuellen Anwendung.
        /// </summary>
        /// <param name="ex">Auszuwertenden Fehler</param>
        /// <param name="appInfo">Informationen über die Anwendung</param>
        public static void Write(Exception ex, IApplicationInfo appInfo)
        {
            Write(new Info(ex), appInfo);
        }

        /// <summary>
        /// Schreibt einen Eintrag in die Datei CynoDor.Debug.dat im Ordner Log der aktuellen Anwendung.
        /// </summary>
        /// <param name="info">Informationen zur Fehlerstelle</param>
        /// <param name="appInfo">Informationen über die Anwendung</param>
        public static void Write(Info info, IApplicationInfo appInfo)
        {
            WriteCynoDorDebugDat(info, appInfo);
        }

        /// <summary> 
        /// Schreibt die Fehlerinformationen Datum;Uhrzeit;Client;Session;Username;Anwendung;Quelldatei;Funktion;Fehlerart;Meldung
        /// werden in die Datei mit Namen: CynoDor.Debug.dat, 
        /// die sich im Ordner Log des Anwendungsverzeichnis 
        /// oder im Ordner logs/Anwendungsname (Assemblyname) 
        /// unter dem Windows Programmorder oder AppDataDirectory befindet. 
        /// Ist kein Log Ordner vorhanden wird er angelegt. 
        /// Die bei Windows XP anzuwendenden Ordnerrechte sind Schreiben und Ändern. 
        /// </summary> 
        private static void WriteCynoDorDebugDat(Info pInfo, IApplicationInfo appInfo)
        {
            // Every failure here is swallowed so that error logging can never raise a second
            // error.
            try
            {
                // Anwendungsdaten 
                string strLogFileName;
                string clientComputerName;
                string strSessionID;
                string username;
                string strAppname;

                if (appInfo != null)
                {
                    strLogFileName = Tools.GetLogFileName(appInfo.LogPath);
                    clientComputerName = appInfo.ClientComputerName;
                    strSessionID = appInfo.SessionID;
                    username = appInfo.UserName;
                    strAppname = appInfo.AppName;
                }
                else
                {
                    // Without application info the entry goes to a "log" folder under the base
                    // directory, which GetLogFileName creates if needed.
                    strLogFileName = Tools.GetLogFileName(AppDomain.CurrentDomain.BaseDirectory);
                    clientComputerName = Environment.MachineName;
                    strSessionID = "";
                    username = Environment.UserName;

                    // GetEntryAssembly is null when called from unmanaged hosts, so the project
                    // title is the fallback, and an empty name is the last resort.
                    try
                    {
                        System.Reflection.Assembly assembly = System.Reflection.Assembly.GetEntryAssembly();
                        if (assembly != null)
                        {
                            strAppname = assembly.GetName().Name;
                        }
                        else
                        {
                            strAppname = CynoDor.My.MyProject.Application.Info.Title;
                        }
                    }
                    catch (Exception ex1)
                    {
                        try
                        {
                            strAppname = CynoDor.My.MyProject.Application.Info.Title;
                        }
                        catch (Exception exMP)
                        {
                            strAppname = "";
                        }
                    }
                }

                // Trace lines become further ';' columns, so one entry may have more fields than
                // the header row.
                string strLine = pInfo.GetStackTrace.Replace(System.Environment.NewLine, ";");
                string strMsg = null;
                strMsg = pInfo.GetMessage(Info.StackDetail.Full).Replace(Environment.NewLine, " - ");
                // Semicolons inside the message are replaced so they do not shift the columns of
                // the entry.
                strMsg = strMsg.Replace(";", ",");
                string logentry = string.Format("{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10}", DateTime.Now.ToShortDateString(), DateTime.Now.ToLongTimeString(), clientComputerName, strSessionID, username, strAppname, pInfo.GetSourceFile, pInfo.GetFunction, pInfo.GetExceptionTyp, strMsg, strLine);


                // Datei öffnen z. B.: log/CynoDor.Debug.dat 
                bool bAppend = false;
                // Same size rule as the debug file: below 1,000,000 bytes append, otherwise start
                // over.
                if (File.Exists(strLogFileName))
                {
                    bAppend = new FileInfo(strLogFileName).Length < 1000000;
                }

                StreamWriter sw = new StreamWriter(strLogFileName, bAppend, System.Text.Encoding.GetEncoding(1252));
                using (sw)
                {
                    // The header row is written only when the file is new or was started over, so
                    // it heads every file exactly once.
                    if (!bAppend)
                    { 
                        // Kopfzeile schreiben
                        sw.WriteLine("Datum;Uhrzeit;Client;Session;Username;Anwendung;Quelldatei;Funktion;Fehlerart;Meldung;Stacktrace");
                    }
                    sw.WriteLine(logentry);
                }
            }
            catch (Exception ex)
            {
                // ohne msgbox ...
            }
        }
        #endregion
    }
}
