/*
 * Writes timestamped plain-text lines to a file named Debug.txt, placed in the application info's
 * LogPath or, without application info, in the application directory. Both Write overloads end in
 * WriteLogEntry, which opens, writes and closes the file on every call. When the existing file is
 * too large, the next call overwrites it instead of appending. LogCurrentStackTrace reduces the
 * current call stack to "Class:Line" entries for frames with a .vb source file and logs them as
 * one line. Any write error is swallowed, so logging never throws to the caller.
 */
using System;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Shapes;
using System.IO;
using Microsoft.VisualBasic;

namespace CynoDor.Fehler.Base
{
    /// <summary>
    /// Class for logging messages
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Debug
    {
        /// <summary>
        /// May be null; ProtocolFile then falls back to the application directory.
        /// </summary>
        private IApplicationInfo _appInfo;

        /// <summary>
        /// Allocates a new instance of the class Debug
        /// </summary>
        public Debug(IApplicationInfo appInfo)
        {
            ApplicationInfo = appInfo;
        }

        /// <summary>
        /// Allocates a new instance of the class Debug and output the given message 
        /// </summary>
        /// <param name="msg">Message</param>
        public Debug(IApplicationInfo appInfo, string msg)
            : this(appInfo)
        {
            // The this(appInfo) call runs first, so the log path is already resolved from appInfo
            // when this message is written.
            Write(msg);
        }

        #region " Property ApplicationInfo "

        private IApplicationInfo ApplicationInfo
        {
            get
            {
                return _appInfo;
            }
            set
            {
                _appInfo = value;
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
                    // Recomputed on every access; unlike Protocol, no "log" subfolder is added or
                    // created, so LogPath must already exist for the write to succeed.
                    ProtocolFileRet = System.IO.Path.Combine(ApplicationInfo.LogPath, "Debug.txt");
                }
                else
                {
                    ProtocolFileRet = System.IO.Path.Combine(CynoDor.My.MyProject.Application.Info.DirectoryPath, "Debug.txt");
                }
                return ProtocolFileRet;
            }
        }
        #endregion

        /// <summary>
        /// Write message to log file
        /// </summary>
        /// <param name="msg">Message</param>
        public void Write(string msg)
        {
            WriteLogEntry(msg);
        }

        /// <summary>
        /// Write message to log file
        /// </summary>
        /// <param name="msg">Message</param>
        /// <param name="category">Category</param>
        public void Write(string msg, string category)
        {
            // Example: Write("disk full", "IO") logs "IO: disk full".
            Write(string.Format("{0}: {1}", category, msg));
        }

        /// <summary>
        /// Funktion gibt eine Meldung in die LogDatei aus.
        /// </summary>
        private void WriteLogEntry(string msg)
        {
            bool bFileExists = false;
            if (System.IO.File.Exists(ProtocolFile))
            {
                // Despite its name, this flag decides whether to append: true only while the file
                // is under 1,000,000 bytes. A missing or larger file is overwritten, which starts
                // the log over.
                bFileExists = new System.IO.FileInfo(ProtocolFile).Length < 1000000;
            }

            try
            {
                // Code page 1252 is used for every write, so characters outside it are not kept as
                // written.
                var sw = new System.IO.StreamWriter(ProtocolFile, bFileExists, System.Text.Encoding.GetEncoding(1252));
                using (sw)
                {
                    // Convert.ToString(DateTime.Now) follows the current culture's date format.
                    sw.WriteLine(Convert.ToString(DateTime.Now) + ": " + msg);
                }
            }
            catch (Exception ex)
            {
                // ohne msgbox ...
            }
        }

        public void LogCurrentStackTrace()
        {
            string stackTrace = GetAllStacktrace(System.Environment.StackTrace);
            Write(stackTrace);
        }


        private string GetAllStacktrace(string stackTrace)
        {
            string fullStackTrace = "";

            // Splits only on the first character of NewLine, and the loop below starts at index 1,
            // so the first piece is never examined.
            string[] stackLines = stackTrace.Split(System.Environment.NewLine[0]);
            int intLen = stackLines.Length - 1;
            for (int i = 1; i <= intLen; i++)
            {
                // Only frames that carry a .vb source location are kept; frames without file info
                // are dropped.
                if (stackLines[i].Contains(".vb:"))
                {
                    fullStackTrace += "; " + GetLineFromStack(stackLines[i]);
                }
            }
            
            // Example: "; A.B:10; C.D:20" becomes " A.B:10; C.D:20". Only the leading ';' is
            // removed, not the space after it.
            return fullStackTrace.TrimStart(';');
        }

        private string GetLineFromStack(string stack)
        {
            string stackLine = "";
            string[] strStackLines = Strings.Split(stack, System.Environment.NewLine, -1, CompareMethod.Binary);
            for (int istackLines = 0; istackLines < strStackLines.Length; istackLines++)
            {
                string strStackLine = strStackLines[istackLines];
                strStackLine = strStackLine.Replace("..", ".");
                // Example: "   at Foo.Bar.Baz(Int32 x) in C:\src\veh_gen.vb:Zeile 210" yields "
                // at Foo.Bar.Baz" before '(', and its last space-separated token "Foo.Bar.Baz".
                string[] strClass = strStackLine.Split('(')[0].Split(' ');
                string strClassname = strClass[strClass.Length - 1];
                string strLineNumber = GetLineNumberFromStack(strStackLine);
                // Each loop pass overwrites stackLine, so when the input holds several lines, only
                // the last one is returned.
                stackLine = strClassname + ":" + strLineNumber;
            }

            return stackLine;
        }

        private string GetLineNumberFromStack(string stackTrace)
        {
            string strLine = "";
            try
            {
                // Matches a ":Zeile" marker followed by digits. Without a match, Value is empty
                // and the method returns "".
                var regex = new System.Text.RegularExpressions.Regex("(\\:{1}Zeile [0-9]+)");
                System.Text.RegularExpressions.Match m = regex.Match(stackTrace);
                if (m != null)
                {
                    strLine = m.Value.Replace(":Zeile", "").Trim();
                }
            }
            catch (Exception ex)
            {
                // ohne msgbox ...
            }
            return strLine;
        }
    }
}
