/*
 * Appends semicolon-separated log lines to Debug.txt in the folder named by
 * Globals.GetInfo.LogPath. Each static Write call creates a new instance, works out the file path,
 * and writes one line. A file that has reached one million bytes is overwritten rather than
 * appended to. The two overloads without a category do nothing unless Globals.IsDebug is set.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace CynoDor.MapAndReport.Tools.Gis.Fehler
{
    public class Debug
    {
        private string _debugFile;
        private string InstanceId { get; set; }
        /// <summary>
        /// Resolved on first access: it creates the log folder if needed and then caches the full
        /// file path for this instance.
        /// </summary>
        private string DebugFile
        {
            get
            {
                if (_debugFile != null)
                    return _debugFile;

                string path = Path.Combine(Globals.GetInfo.LogPath);
                if (!Directory.Exists(path))
                    Directory.CreateDirectory(path);

                _debugFile = Path.Combine(path, "Debug.txt");
                return _debugFile;
            }
        }

        /// <summary>
        /// Only the exception's message is logged, under the category "Exception".
        /// </summary>
        public static void Write(Exception ex)
        {
            if (!Globals.IsDebug)
                return;

            Debug debug = new Debug();
            debug.WriteFile(ex.Message, "Exception");
        }

        public static void Write(string msg)
        {
            if (!Globals.IsDebug)
                return;

            Debug debug = new Debug();
            debug.WriteFile(msg, null);
        }

        /// <summary>
        /// Unlike the other overloads, this one is not gated by Globals.IsDebug and always writes.
        /// </summary>
        public static void Write(string msg, string category)
        {
            Debug debug = new Debug();
            debug.WriteFile(msg, category);
        }

        private void WriteFile(string message, string category)
        {
            bool fileExists = false;
            if (File.Exists(DebugFile))
            {
                FileInfo fi = new FileInfo(DebugFile);
                // Controls appending. For example, a 999,999-byte file is appended to, while a
                // 1,000,000-byte file is overwritten and starts again with a header line.
                fileExists = (fi.Length < 1000000);
            }

            if (!Directory.Exists(Path.GetDirectoryName(DebugFile)))
                Directory.CreateDirectory(Path.GetDirectoryName(DebugFile));

            if (string.IsNullOrEmpty(category))
                category = "";

            // Seven fields in the order of the header line; a category that is null or empty is
            // written as an empty field.
            string tmpMessage = string.Format("{0};{1};{2};{3};{4};{5};{6}", DateTime.Now.ToShortDateString(), DateTime.Now.ToString("HH:mm:ss:fff"), Environment.MachineName, Environment.UserName, InstanceId, category, message);

            // Schreiben
            using (StreamWriter sw = new StreamWriter(DebugFile, fileExists, System.Text.Encoding.GetEncoding(1252)))
            {
                // A header is written only when the file is new or has just been overwritten.
                if (!fileExists)
                    sw.WriteLine("Date;Time;Client;Username;Instance;Category;Message");

                sw.WriteLine(tmpMessage);
            }
        }
    }
}
