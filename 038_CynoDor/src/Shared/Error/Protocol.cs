/*
 * Writes exception reports as semicolon-separated rows to CynoDor.Debug.dat in a log folder, one
 * row per report under a fixed header line. Write(Exception) wraps the exception in Info, and
 * WriteDebug flattens that Info into a row. The file is rewritten with a fresh header once it
 * reaches 1,000,000 bytes. The file name is resolved once from LogPath and then cached, and any
 * write failure is swallowed.
 */
using System;
using System.IO;
using System.Text;
using CynoDor.Contracts;
using CynoDor.Shared.Error.Base;

namespace CynoDor.Shared.Error
{
    /// <summary>
    ///     Schreibt Protokolldaten ins Logfile
    /// </summary>
    public class Protocol : ErrorBase
    {
        private string _protocolFileName;

        internal string ProtocolFile
        {
            get
            {
                if (string.IsNullOrEmpty(_protocolFileName))
                    _protocolFileName = GetLogFileName(LogPath);

                return _protocolFileName;
            }
        }

        public Protocol()
        {
        }

        public Protocol(IAppInfo appInfo) : base(appInfo)
        {
        }

        public void Write(Exception ex)
        {
            Write(new Info(ex));
        }

        public void Write(Info info)
        {
            WriteDebug(info);
        }

        private void WriteDebug(Info info)
        {
            try
            {
                // Each stack line becomes its own ';'-separated field after the Stacktrace column,
                // so a row can have more fields than the header.
                var stackTrace = info.GetStackTrace.Replace(Environment.NewLine, ";");

                // Newlines and semicolons are replaced so the message stays inside a single field.
                var message = info.GetMessage(Info.StackDetail.Full).Replace(Environment.NewLine, " - ").Replace(";", ",");

                var entry = DateTime.Now.ToShortDateString() + ";" +
                            DateTime.Now.ToLongTimeString() + ";" +
                            ComputerName + ";" +
                            SessionId + ";" +
                            UserName + ";" +
                            AppName + ";" +
                            info.GetSourceFile + ";" +
                            info.GetFunction + ";" +
                            info.GetExceptionTyp + ";" +
                            message + ";" +
                            stackTrace;

                // A missing file, or one of at least 1,000,000 bytes, is overwritten instead of
                // appended to, which also triggers the header write.
                var doAppend = File.Exists(ProtocolFile) && new FileInfo(ProtocolFile).Length < 1000000;

                using (var writer = new StreamWriter(ProtocolFile, doAppend, Encoding.GetEncoding(1252)))
                {
                    if (!doAppend)
                        writer.WriteLine(
                            "Datum;Uhrzeit;Client;Session;Username;Anwendung;Quelldatei;Funktion;Fehlerart;Meldung;Stacktrace");

                    writer.WriteLine(entry);
                }
            }
            catch
            {
                //egal
            }
        }


 
        /// <summary>
        /// Builds path\AppName\AppVersion\AppName.log and creates the version folder if needed.
        /// ProtocolFile uses GetLogFileName instead.
        /// </summary>
        public string GetLogFileName2(string path)
        {
            var appFolder = Path.Combine(AppName, AppVersion);
            var logFileName = AppName + ".log";
            var destLogPath = Path.Combine(path, appFolder);
       
            if (!Directory.Exists(destLogPath))
                Directory.CreateDirectory(destLogPath);

            var logFile = Path.Combine(destLogPath, logFileName);
            return logFile;
        }


        public static string GetLogFileName(string path)
        {
            string fileName;

            var path2 = path.TrimEnd(Path.DirectorySeparatorChar);

            // Trailing separators are trimmed first, so "C:\App\Log\" counts as ending in \log
            // (case ignored) and yields C:\App\Log\CynoDor.Debug.dat. Any other folder gets a
            // "log" subfolder created inside it.
            if (!path2.EndsWith(Path.DirectorySeparatorChar + "log", StringComparison.CurrentCultureIgnoreCase))
            {
                var logPath = Path.Combine(path, "log");

                if (!Directory.Exists(logPath))
                    Directory.CreateDirectory(logPath);

                fileName = Path.Combine(logPath, "CynoDor.Debug.dat");
            }
            else
            {
                fileName = Path.Combine(path, "CynoDor.Debug.dat");
            }

            return fileName;
        }
    }
}
