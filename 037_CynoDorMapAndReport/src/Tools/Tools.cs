using System;
using System.Data;
using System.Globalization;
using System.IO;

namespace CynoDor.MapAndReport.Tools {
    internal static class Tools {
        public static string GetDateFormat(DataColumn column) {
            return !column.ExtendedProperties.Contains("DataType") ? "" : GetDateFormat(column.ExtendedProperties["DataType"].ToString());
        }

        private static string GetDateFormat(string typeName) {
            switch (typeName) {
                case "Date":
                    return CultureInfo.InstalledUICulture.DateTimeFormat.ShortDatePattern;

                case "Time":
                    return CultureInfo.InstalledUICulture.DateTimeFormat.LongTimePattern;

                default:
                    return CultureInfo.InstalledUICulture.DateTimeFormat.ShortDatePattern + " " + CultureInfo.InstalledUICulture.DateTimeFormat.LongTimePattern;
            }
        }

        /// <summary>
        /// Returns the name of the first free name index in the list.
        /// </summary>
        /// <param name="baseName">The name should start in the syntax [name].</param>
        /// <param name="checkName">This method should check if the parameter "name" is free or not.</param>
        /// <param name="suffixFormat">The name should be suffixed in an user defined syntax. Syntax: a {0} is a placeholder.</param>
        /// <param name="extension"></param>
        /// <returns>Returns the name of the first free name index.</returns>
        public static string GetNextFreeName(string baseName, Func<string, object> checkName, string suffixFormat = "{0}", string extension = "") {
            // An empty base name becomes "Neu". Index 0 adds no suffix, then suffixFormat is used,
            // e.g. "a.pdf", "a-1.pdf", "a-2.pdf".
            if (baseName.IsEmpty()) { baseName = "Neu"; }
            string name = "";
            for (int i = 0; i >= 0; i++) {
                name = String.Format("{0}{1}{2}", baseName, i == 0 ? "" : (String.Format(suffixFormat, i)), extension);
                var dlgResult = checkName(name);
                // A name is free when checkName returns null, false or a value not above zero; the
                // loop stops at the first free name.
                if (dlgResult == null || !dlgResult.ConvertTo<bool>(true) || dlgResult.ConvertTo<int>(1) <= 0) {
                    break;
                }
            }
            return name;
        }
        /// <summary>
        /// Only checks that the path's root drive exists, not the path itself; a path without a
        /// root checks the empty string.
        /// </summary>
        public static bool DriveExists(string path) {
            return Directory.Exists(Path.GetPathRoot(path) ?? "");
        }

        public static void CreateDirectory(string path)
        {
            if (Directory.Exists(path))
            {
                return;
            }

            Directory.CreateDirectory(path);
        }

        /// <summary>
        /// "Display|pattern" splits into its two parts; text without '|' is used for both. Parts
        /// after a second '|' are ignored.
        /// </summary>
        public static Tuple<string, string> GetPatternFromString(string pattern) {
            var parts = pattern.Split('|');
            return parts.Length <= 1 ? new Tuple<string, string>(pattern, pattern) : new Tuple<string, string>(parts[0], parts[1]);
        }
    }
}
