/*
 * Wraps .NET regex replacement and turns German umlauts and ß into ASCII digraphs, optionally also
 * removing spaces and lowercasing. Each step returns null or empty input unchanged.
 */
namespace CynoDor.MapBasicHelper
{
    public class Regex
    {
        public static string Replace(string input, string pattern, string replacement)
        {
            if (string.IsNullOrEmpty(input)) return input;
            return System.Text.RegularExpressions.Regex.Replace(input, pattern, replacement);
        }

        public static string ReplaceUmlauteLeerLower(string zeichen)
        {
            if (string.IsNullOrEmpty(zeichen)) return zeichen;
            // Lowercasing runs before the replacement, so capital umlauts become lowercase
            // digraphs. For example, "Große Ähre" becomes "grosseaehre".
            zeichen = ReplaceUmlauteLeer(zeichen.ToLower());
            return zeichen;
        }

        public static string ReplaceUmlauteLeer(string input)
        {
            if (string.IsNullOrEmpty(input)) return input;
            input = ReplaceUmlaute(input);
            // Only ordinary spaces are removed; tabs and other whitespace remain.
            input = input.Replace(" ", "");
            return input;
        }

        public static string ReplaceUmlaute(string input)
        {
            if (string.IsNullOrEmpty(input)) return input;
            return input.Replace("Ä", "Ae").Replace("ä", "ae").Replace("Ö", "Oe").Replace("ö", "oe").Replace("Ü", "Ue").Replace("ü", "ue").Replace("ß", "ss");
        }
    }
}
