/*
 * Classifies strings by their form alone, without touching the file system: link prefixes,
 * drive-letter and UNC paths, and integers.
 */
using System.Text.RegularExpressions;

namespace CynoDor.Shared.Tools
{
    public class Regexp
    {
        public static bool IsHyperLink(string strIn)
        {
            return
                strIn.StartsWith("http://") ||
                strIn.StartsWith("https://") ||
                strIn.StartsWith("www.") ||
                strIn.StartsWith("ftp://") ||
                strIn.StartsWith("ftp.");
        }


        public static bool IsLocalPath(string strIn)
        {
            // The colon must be at index 1 and be followed by a backslash: "C:\x" passes, while
            // "C:x" and "AB:\x" fail.
            return strIn.IndexOf(":") == 1 ? System.Text.RegularExpressions.Regex.IsMatch(strIn, @"([a-zA-Z]\:\\)") : false;
        }


        public static bool IsNetworkPath(string strIn)
        {
            return strIn.StartsWith(@"\\") ? System.Text.RegularExpressions.Regex.IsMatch(strIn, @"(\\\\[a-zA-Z])") : false;
        }


        public static bool IsRegularPath(string strIn)
        {
            return Regex.IsMatch(strIn,
                @"^((([a-zA-Z]:)|(\\{2}[\w,\-,_]+)|(\\{2}(?:(?:25[0-5]|2[0-4]\d|[01]\d\d|\d?\d)(?(?=\.?\d)\.)){4}))(\\(\w[\w ]*)))");
        }


        public static bool IsInteger(string strIn)
        {
            // \z anchors to the very end, so a trailing newline is rejected. There is no range
            // check, so a digit string too long for int still passes.
            return !string.IsNullOrEmpty(strIn) ? Regex.IsMatch(strIn, @"^-?[0-9]+\z") : false;
        }
    }
}
