using System;
using System.Linq;
using System.IO;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;

namespace CynoDor.Extensions
{
    public static class StringExtensions
    {
        /// <summary>
        /// New IsNullOrEmpty method for Strings
        /// (Instead of duplicating the methods)
        /// </summary>
        public static bool IsEmpty(this string value )
        {
            // Extension methods can be called on a null reference, so this returns true for null
            // without throwing.
            return string.IsNullOrEmpty(value); 
        }

        /// <summary>
        /// The Method works as the negated IsNullOrEmpty method
        /// </summary>
        public static bool IsNotEmpty(this string value )
        {
            // Returns false for null as well as for an empty string.
            return !string.IsNullOrEmpty(value);
        }

        /// <summary>
        /// Extension form of string.IsNullOrEmpty.
        /// </summary>
        public static bool IsNullOrEmpty(this string value)
        {
            return string.IsNullOrEmpty(value);
        }

        /// <summary>
        /// With trim, text of blanks only counts as empty too.
        /// </summary>
        public static bool IsEmpty(this string value, bool trim)
        {
            return trim ? string.IsNullOrWhiteSpace(value) : string.IsNullOrEmpty(value);
        }

        public static bool IsNotEmpty(this string value, bool trim)
        {
            return !IsEmpty(value, trim);
        }

        public static bool IsNotNullOrEmpty(this string value)
        {
            return !string.IsNullOrEmpty(value);
        }

        /// <summary>
        /// Marks a name inside a message: "Die Tabelle [Name] wurde nicht gefunden".
        /// </summary>
        public static string Highlight(this string value)
        {
            return "[" + value + "]";
        }

        public static string Highlight(this object value)
        {
            return Highlight(value == null ? "" : value.ToString());
        }

        // The ...IC forms compare ignoring case; null never matches.
        public static bool StartsWithIC(this string value, string start)
        {
            return value != null && start != null && value.StartsWith(start, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// True when the value starts with any of the beginnings.
        /// </summary>
        public static bool StartsWithIC(this string value, params string[] starts)
        {
            return starts != null && starts.Any(start => StartsWithIC(value, start));
        }

        public static bool EndsWithIC(this string value, string end)
        {
            return value != null && end != null && value.EndsWith(end, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// True when the value ends with any of the endings.
        /// </summary>
        public static bool EndsWithIC(this string value, params string[] ends)
        {
            if (ends == null)
                return false;
            foreach (string end in ends)
                if (EndsWithIC(value, end))
                    return true;
            return false;
        }

        public static bool ContainsIC(this string value, string part)
        {
            return value != null && part != null && value.IndexOf(part, StringComparison.OrdinalIgnoreCase) >= 0;
        }

        /// <summary>
        /// True when the value contains any of the parts.
        /// </summary>
        public static bool ContainsIC(this string value, params string[] parts)
        {
            return parts != null && parts.Any(part => ContainsIC(value, part));
        }

        /// <summary>
        /// Compares two strings; null and "" count as equal.
        /// </summary>
        public static bool IsEqual(this string value, string other, bool ignoreCase = false)
        {
            return string.Equals(value ?? "", other ?? "", ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal);
        }

        /// <summary>
        /// True when the value equals one of the items, ignoring case (names, file extensions).
        /// </summary>
        public static bool IsIn(this string value, params string[] items)
        {
            return IsIn(value, (System.Collections.Generic.IEnumerable<string>)items);
        }

        public static bool IsIn(this string value, System.Collections.Generic.IEnumerable<string> items)
        {
            if (value == null || items == null)
                return false;
            foreach (string item in items)
                if (IsEqual(value, item, true))
                    return true;
            return false;
        }

        public static string EnsureEndsWith(this string value, string end)
        {
            if (value == null)
                return end;
            return value.EndsWith(end, StringComparison.OrdinalIgnoreCase) ? value : value + end;
        }

        /// <summary>
        /// Puts the value between start and end, e.g. Quote("'", "'") or Quote("[", "]"); without
        /// arguments in double quotes (MapBasic strings), with one argument between two of it.
        /// </summary>
        public static string Quote(this string value, string start = "\"", string end = null)
        {
            return start + value + (end ?? start);
        }

        public static string Quote(this string value, char start, char end)
        {
            return Quote(value, start.ToString(), end.ToString());
        }

        /// <summary>
        /// Quotes every item and joins them: {a, b}.QuoteJoin(",", "[", "]") gives "[a],[b]".
        /// </summary>
        public static string QuoteJoin(this System.Collections.Generic.IEnumerable<string> list, string separator, string start, string end)
        {
            return string.Join(separator, System.Linq.Enumerable.Select(list, s => Quote(s, start, end)));
        }

        /// <summary>
        /// Reads "1.2.3.4" as a Version; an empty or unreadable text gives null.
        /// </summary>
        public static Version ToVersion(this string value)
        {
            Version version;
            return Version.TryParse((value ?? "").Trim(), out version) ? version : null;
        }

        /// <summary>
        /// The first maxLength characters; shorter text stays as it is.
        /// </summary>
        public static string TrimToMaxLength(this string value, int maxLength)
        {
            if (value == null || value.Length <= maxLength)
                return value;
            return value.Substring(0, maxLength);
        }

        /// <summary>
        /// Regex.Replace: pattern is a regular expression, e.g. "\\n|\\r" or "_" + sessionId with IgnoreCase.
        /// </summary>
        public static string ReplaceWith(this string value, string pattern, string replacement, RegexOptions options = RegexOptions.None)
        {
            if (value == null)
                return null;
            return Regex.Replace(value, pattern, replacement, options);
        }

        /// <summary>
        /// Like Visual Basic's IsNumeric: true for text that reads as a number.
        /// </summary>
        public static bool IsNumeric(this string value)
        {
            return Information.IsNumeric(value);
        }

        /// <summary>
        /// True for text that DateTime.Parse reads (current culture).
        /// </summary>
        public static bool IsDate(this string value)
        {
            DateTime date;
            return DateTime.TryParse(value, out date);
        }

        public static string FormatStr(this string format, params object[] args)
        {
            return string.Format(format, args);
        }

        /// <summary>
        /// The text between the first start and the next end after it, e.g. "Select a From t Where x"
        /// .GetBetween("From", "Where") gives " t ". "" when start or end is missing.
        /// </summary>
        public static string GetBetween(this string value, string start, string end, bool ignoreCase = false)
        {
            StringComparison comparison = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
            if (value == null)
                return "";
            int i = value.IndexOf(start, comparison);
            if (i < 0)
                return "";
            i += start.Length;
            int j = value.IndexOf(end, i, comparison);
            return j < 0 ? "" : value.Substring(i, j - i);
        }

        /// <summary>
        /// The text after the first start; "" when start is missing.
        /// </summary>
        public static string GetAfter(this string value, string start, bool ignoreCase = false)
        {
            if (value == null)
                return "";
            int i = value.IndexOf(start, ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal);
            return i < 0 ? "" : value.Substring(i + start.Length);
        }

        /// <summary>
        /// True when the path lies in rootPath or below it (case and the separator at the end do not matter).
        /// </summary>
        public static bool StartsWithPath(this string path, string rootPath)
        {
            if (path.IsEmpty() || rootPath.IsEmpty())
                return false;
            string root = Path.GetFullPath(rootPath).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
            string full = Path.GetFullPath(path);
            return full.Equals(root, StringComparison.OrdinalIgnoreCase)
                || full.StartsWithIC(root + Path.DirectorySeparatorChar);
        }

        /// <summary>
        /// The text as one SQL/filter string literal in single quotes, quotes inside doubled: O'Neil gives 'O''Neil'.
        /// </summary>
        public static string HQ(this string value)
        {
            return "'" + value.Replace("'", "''") + "'";
        }
    }
}
