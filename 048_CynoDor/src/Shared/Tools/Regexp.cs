/*
 * Classifies strings as web or FTP links, drive paths, UNC paths or integers by prefix checks and
 * regular expressions; every method except IsInteger throws on null input.
 */
using System.Text.RegularExpressions;

namespace CynoDor.Shared.Tools
{
    public class Regexp
    {
        public static bool IsHyperLink(string strIn)
        {
            return strIn.StartsWith("http://") || strIn.StartsWith("https://") || strIn.StartsWith("www.") || strIn.StartsWith("ftp://") || strIn.StartsWith("ftp.");
        }

        public static bool IsLocalPath(string strIn)
        {
            // The colon must be the second character, so "C:\data" reaches the regex but "file:x"
            // is rejected; the regex is unanchored and only looks for a letter followed by ":\".
            if (strIn.IndexOf(":") == 1)
                return Regex.IsMatch(strIn, @"([a-zA-Z]\:\\)");

            return false;
        }

        public static bool IsNetworkPath(string strIn)
        {
            if (strIn.StartsWith(@"\\"))
                return Regex.IsMatch(strIn, @"(\\\\[a-zA-Z])");

            return false;
        }

        public static bool IsRegularPath(string strIn)
        {
            return Regex.IsMatch(strIn, @"^((([a-zA-Z]:)|(\\{2}[\w,\-,_]+)|(\\{2}(?:(?:25[0-5]|2[0-4]\d|[01]\d\d|\d?\d)(?(?=\.?\d)\.)){4}))(\\(\w[\w ]*)))");
        }

        public static bool IsInteger(string strIn)
        {
            if (!string.IsNullOrEmpty(strIn))
                return Regex.IsMatch(strIn, @"^-?[0-9]+\z");

            return false;
        }
    }
}
