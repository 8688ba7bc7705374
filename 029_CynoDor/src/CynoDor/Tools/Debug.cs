/*
 * Writes timestamped debug lines to debug.txt inside LogPath. LogPath must be set before Write,
 * because the file path is built outside the try block. Failures while opening or writing the file
 * are swallowed, so logging does not interrupt the caller.
 */
using System;

using System.Text;
using Microsoft.VisualBasic;
using System.IO;

namespace CynoDor.Tools
{
    public class Debug
    {
        const string DEBUG_FILE = "debug.txt";

        string mLogPath;
        public string LogPath
        {
            get { return mLogPath; }
            set { mLogPath = value; }
        }

        string LogFile
        {
            get { return Path.Combine(LogPath, DEBUG_FILE); }
        }

        public void Write(string msg)
        {
            bool append = false;
            StreamWriter sw = null;
            string strFile = LogFile;
            if (File.Exists(strFile))
            {
                FileInfo fi = new FileInfo(strFile);
                // The file is appended to only while it is below 1,000,000 bytes. At or above that
                // size, append is false and the StreamWriter truncates the file, so the log starts
                // over.
                append = (fi.Length < 1000000);
            }

            //1252 = ANSI
            Encoding enc = Encoding.GetEncoding(1252);
            try
            {
                sw = new StreamWriter(strFile, append, enc);
                sw.WriteLine(DateTime.Now + ": " + msg);
            }
            catch (Exception)
            {
            }
            finally
            {
                if (sw != null)
                {
                    sw.Close();
                }
            }
        }
    }
}
