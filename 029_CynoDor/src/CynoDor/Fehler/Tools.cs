/*
 * Holds two static helpers: one re-throws an exception as a new one of matching kind, and one
 * resolves the path of CynoDor.Debug.dat inside a "log" folder, creating that folder when needed.
 */
using System;

namespace CynoDor.Fehler
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Tools
    {
        public Tools()
        {
        }
        // wirft eine neue Exception weiter wobei die Stacktarce enthalten ist 
        public static void ThrowException(Exception ex)
        {
            // InfoException and WarningException are recreated from their message only, so their
            // original stack trace and ErrorNumber are not carried over. Any other exception is
            // wrapped as the inner exception of a new Exception.
            if (ex is InfoException)
            {
                throw new InfoException(ex.Message);
            }
            else if (ex is WarningException)
            {
                throw new WarningException(ex.Message);
            }
            else
            {
                throw new Exception(ex.Message, ex);
            }
        }

        public static string GetLogFileName(string path)
        {
            string logPath;
            // Example: "C:\App" creates "C:\App\log" if missing and gives
            // "C:\App\log\CynoDor.Debug.dat". "C:\App\Log\" already ends in a log folder (matched
            // without regard to case), so it is used as is.
            if (!(path.EndsWith(Convert.ToString(System.IO.Path.DirectorySeparatorChar) + "log", StringComparison.CurrentCultureIgnoreCase) || path.EndsWith(Convert.ToString(System.IO.Path.DirectorySeparatorChar) + "log" + Convert.ToString(System.IO.Path.DirectorySeparatorChar), StringComparison.CurrentCultureIgnoreCase)))
            {
                string logFolder = System.IO.Path.Combine(path, "log");
                if (!System.IO.Directory.Exists(logFolder))
                {
                    System.IO.Directory.CreateDirectory(logFolder);
                }
                logPath = System.IO.Path.Combine(logFolder, "CynoDor.Debug.dat");
            }
            else
            {
                logPath = System.IO.Path.Combine(path, "CynoDor.Debug.dat");
            }
            return logPath;
        }
    }
}
