/*
 * Builds a MapBasic FileOpenDlg expression restricted to TAB files, escapes the caller's text for
 * a quoted MapBasic string, and evaluates it through MapInfo Pro to get the chosen path.
 */
using MapInfo.Types;

namespace CynoDor.AddIn.Views
{
    internal static class ExtensionMethods
    {
        public static string OpenTableDialog(this IMapInfoPro pro, string path = "", string prompt = "Open Table")
        {
            if (string.IsNullOrEmpty(path))
            {
                return pro.EvalMapBasicCommand("FileOpenDlg(GetPreferencePath$(0), \"\", \"TAB\", \"" + EscapeMapBasic(prompt) + "\")");
            }

            return pro.EvalMapBasicCommand("FileOpenDlg(\"" + EscapeMapBasic(path) + "\", \"\", \"TAB\", \"" + EscapeMapBasic(prompt) + "\")");
        }

        private static string EscapeMapBasic(string value)
        {
            // Doubles each quote so the text stays inside one MapBasic string literal, e.g. a"b
            // becomes a""b; null becomes an empty string.
            return value?.Replace("\"", "\"\"") ?? string.Empty;
        }
    }
}
