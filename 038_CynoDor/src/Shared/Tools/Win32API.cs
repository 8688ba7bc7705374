/*
 * Looks up the program associated with a file by calling shell32's FindExecutable through
 * P/Invoke.
 */
using System.Runtime.InteropServices;
using System.Text;

namespace CynoDor.Shared.Tools
{
    public class Win32API
    {
        /// <summary>
        /// Gibt die mit einer Datei verknüpfte Applikation zurück. 
        /// </summary>
        /// <param name="filename"></param>
        public static string FindExecutable(string filename)
        {
            // The shell writes the found program path into this 1024-character buffer.
            StringBuilder execName = new StringBuilder(1024);
            long result = 0;

            result = FindExecutableA(filename, string.Empty, execName).ToInt64();

            // Results under 32 are error codes and come back as "Error: (n)" text rather than a
            // path, so callers must check for that prefix.
            if (result < 32)
            {
                return $"Error: ({result})";
            }
            return execName.ToString();
        }


        [DllImport("shell32.dll", EntryPoint = "FindExecutable")]
        private static extern System.IntPtr FindExecutableA(
            string lpFile,
            string lpDirectory,
            StringBuilder lpResult);
    }
}
