using System;

using System.Text.RegularExpressions;
using Microsoft.VisualBasic;

namespace CynoDor.Tools
{
	public class RegExp
	{
        public RegExp()
		{
        }

        /// <summary>
        /// Prüft ob der eingehende String eine Hyperlink ist
        /// </summary>
        public static bool IsHyperLink(string strIn)
        {
            return (strIn.StartsWith("http://") | strIn.StartsWith("https://") | strIn.StartsWith("www.") | strIn.StartsWith("ftp://") | strIn.StartsWith("ftp."));
        }

        /// <summary>
        /// Prüft ob der eingehende String einen lokalen Pfad darstellt
        /// </summary>
        public static bool IsLocalPath(string strIn)
        {
            if (strIn.IndexOf(":") != 1)
                return false;
            else
                return System.Text.RegularExpressions.Regex.IsMatch(strIn, @"([a-zA-Z]\:\\)");
        }

        /// <summary>
        /// Prüft ob der eingehende String einen Netzwerkpfad darstellt
        /// </summary>
        public static bool IsNetworkPath(string strIn)
        {
            if (!strIn.StartsWith(@"\\"))
                return false;
            else
                return System.Text.RegularExpressions.Regex.IsMatch(strIn, @"(\\\\[a-zA-Z])");
        }

        /// <summary>
        /// Prüft ob der eingehende String ein regulärer Windows Pfad ist, also NW oder lokales Windows Laufwerk
        /// </summary>
        public static bool IsRegularPath(string strIn)
        {
            return Regex.IsMatch(strIn, @"^((([a-zA-Z]:)|(\\{2}\w+)|(\\{2}\w+-\w+)|(\\{2}(?:(?:25[0-5]|2[0-4]\d|[01]\d\d|\d?\d)(?(?=\.?\d)\.)){4}))(\\(\w[\w ]*)))");
        }




        /// <summary>
        /// Prüft ob ein eingehender String eine ganze Zahl ist: nur Ziffern, davor höchstens ein Minus
        /// </summary>
        public static bool IsInteger(string strIn)
        {
            if (strIn == null || (strIn == ""))
            {
                return false;
            }
            return Regex.IsMatch(strIn, @"^-?[0-9]+\z");
        }

        /// <summary>
        /// Prüft ob ein eingehender String Leerzeichen und/oder Sonderzeichen enthält
        /// </summary>
        public static bool EnthaeltLeerUndSonderzeichen(string strIn)
        {
            return Regex.IsMatch(strIn, @"[^a-zA-Z0-9äÄöÖüÜß_]");
        }

        /// <summary>
        /// Entfernt alle nicht zulässigen Zeichen eines Dateinamen
        /// </summary>
        public static string BereinigeDateinamen(string strIn)
        {
            return Regex.Replace(strIn, @"[^a-zA-Z0-9äÄöÖüÜß_. ]", "_");
        }

        /// <summary>
        /// prüft ob Buchstaben oder Ziffern enthalten sind.
        /// </summary>
        public static bool IsAlphaNumeric(string strIn)
        {
            return Regex.IsMatch(strIn, @"[0-9a-zA-ZäÄöÖüÜ+-/*~°!""§$%&/()=?²³{}\<>|.,:;@€µ'#*+_`´àáèéòóúùÁÀÉÈÒÓÚÙìíÍÌ]");
        }
    }
}
