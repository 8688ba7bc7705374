/*
 * Appends one semicolon-separated line per exception to a log file under the common application
 * data folder. The file path, application name and version are looked up lazily and cached in
 * static fields. Write wraps an exception in Info, and WriteDebug builds the line from the date,
 * time, machine, user, application, source file, method, type, message and stack trace. A failure
 * while building or writing the line is swallowed.
 */
using System;
using System.IO;
using System.Text;
using CynoDor.Gis.MapInfo64.Error;


namespace CynoDor.Gis.MapInfo64.Error
{
    public static class Protocol
    {
        private static string _appName;
        private static string _appVersion;
        private static string _protocolFileName;

        public static string AppName
        {
            get {
                // An empty name is looked up again on the next read, because only a non-empty
                // value counts as cached.
                if (string.IsNullOrEmpty(_appName))
                {
                    _appName = Tools.GetAppName();
                }                return _appName;
            }        }

        public static string AppVersion
        {
            get {
                if (string.IsNullOrEmpty(_appVersion))
                {
                    _appVersion = new Tools().GetAssemblyVersion();
                }
                return _appVersion;
            }        }

        public static string ProtocolFile
        {
            get {
                if (string.IsNullOrEmpty(_protocolFileName))
                {
                    // Reading this property creates the folder AppName\AppVersion under common
                    // application data if it is missing.
                    _protocolFileName = Tools.GetLogFileName(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData));
                }                return _protocolFileName;
            }        }

        public static void Write(Exception ex)
        {
            Write(new Info(ex));
        }

        public static void Write(Info info)   {
            WriteDebug(info);
        }

        private static void WriteDebug(Info info)   {
            try
            {
                string s = info.GetStackTrace.Replace(Environment.NewLine, ";");
                string m = info.GetMessage(Error.Info.StackDetail.Full);
                // Newlines become " - " and semicolons become commas, so the message stays inside
                // its own column.
                m = m.Replace(Environment.NewLine, " - ").Replace(";", ",");
                string logLine = DateTime.Now.ToShortDateString() + ";" + DateTime.Now.ToLongTimeString() + ";" + Environment.MachineName + ";" + Environment.UserName + ";" + AppName + ";" + info.GetSourceFile + ";" + info.GetFunction + ";" + info.GetExceptionTyp + ";" + m + ";" + s;

                // Appends only when the file exists and is under 1,000,000 bytes; a larger file is
                // overwritten and starts again with the header row.
                bool blnAlreadyExists = File.Exists(ProtocolFile) && new FileInfo(ProtocolFile).Length < 1000000;
                using (var sW = new StreamWriter(ProtocolFile, blnAlreadyExists, Encoding.GetEncoding(1252)))
                {
                    if (!blnAlreadyExists)         {
                        //// Header einmalig hinzufügen
                        sW.WriteLine("Datum;Uhrzeit;Client;Username;Anwendung;Quelldatei;Funktion;Fehlerart;Meldung;Stacktrace");
                    }                    sW.WriteLine(logLine);
                }            }            catch
            {
            }        }
    }
}
