/*
 * Wraps the shell32 FindExecutable call and returns the path of the program associated with a
 * file, or an error text that holds the call's return code.
 */
using System.Runtime.InteropServices;
using System.Text;

namespace CynoDor.Shared.Tools
{
    public class Win32API
    {
        [DllImport("shell32.dll", EntryPoint = "FindExecutable")]
        private static extern System.IntPtr FindExecutableA(string lpFile, string lpDirectory, StringBuilder lpResult);

        public static string FindExecutable(string filename)
        {
            StringBuilder bufResult = new StringBuilder(1024);
            long ret = 0;
            ret = FindExecutableA(filename, string.Empty, bufResult).ToInt64();
            // Returns below 32 are shell error codes; a return of 2, for example, becomes "Error:
            // (2)".
            if (ret < 32)
                return string.Format("Error: ({0})", ret);

            return bufResult.ToString();
        }
    }
}
