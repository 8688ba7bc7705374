/*
 * Shared string and char constants for the project: window and path keys, geometry column aliases,
 * application and module names, date format patterns and file extensions, plus static arrays that
 * group some of them. Each array is built from the constants above it, so renaming a constant also
 * updates every array that uses it. The consts are compile-time values and need no initialization
 * order, so the static arrays can always read them. Nothing here has behaviour; callers compare or
 * combine these values elsewhere.
 */
using System.ComponentModel;

namespace CynoDor.Project.Contracts.Constants
{
    public static class Constants
    {
        public const string WindowWorkbookName = "workbook";
        public const string ApplicationPath = "Programmpfad";
        public const string MainWindowTitle = "Hauptfenster";
        public const string GeomColumnAlias = "OBJECT";
        public const string LinkGeomColumnAlias = "<Object>";
        public const string ExportFileType = ".geozip";
        public const string StyleFileNameEnding = "_Styles";
        public const string SymbolFileNameEnding = "_Symbole";
        public const string AppNameCynoDor = "CynoDor";
        public const string AppNameCynoDorCity = "CynoDor_City";
        public const string AppNameCynoDorCityFloating = "CynoDor_City_F";
        public const string AutoStart = "AutoStart";
        public const string AutoEnde = "AutoEnde";
        public const string Fachmodule = "Fachmodule";
        public const string TabDeveloper = "TabDeveloper";
        /// <summary>
        /// Composite format strings for string.Format: "d" is the standard short date pattern and
        /// "G" the general date and long time pattern, both taken from the current culture.
        /// </summary>
        public const string DefaultDateFormat = "{0:d}";
        public const string DefaultDateTimeFormat = "{0:G}";
        #region Dateinamenendungen
        public const string FileExtExe = ".exe";
        public const string FileExtMbx = ".mbx";
        public const string FileExtWor = ".wor";
        public const string FileExtWox = ".wox";
        public const string FileExtTxt = ".txt";
        public const string FileExtStyle = ".style";
        public const string FileExtTheme = ".theme";
        public const string FileExtView = ".view";
        #endregion Dateinamenendungen
        #region Mapinfomodulnamen
        public const string AppPit = "pit.mbx";
        public const string AppFriedhof = "friedhof.mbx";
        public const string AppWasser = "wasser.mbx";
        public const string AppObjektgestaltung = "objektgestaltung.mbx";
        #endregion Mapinfomodulnamen

        /// <summary>
        /// The Description attribute lets code that reads attributes by reflection show a readable
        /// name for the character constant.
        /// </summary>
        [Description("DoubleQuote")]
        public const char Chr34 = '"';
        [Description("Space")]
        public const char Chr20 = ' ';

        /// <summary>
        /// These are string versions of the two char constants above, for use in string
        /// concatenation and in APIs that take strings.
        /// </summary>
        public const string DoubleQuote = "\"";
        public const string Space = " ";

        public const string ColumnDefaultAll = "%%All%%";

        /// <summary>
        /// Holds four of the extensions above; .exe, .mbx, .wor and .wox are not included.
        /// </summary>
        public static readonly string[] MacroFileExtensions = new[] { FileExtTxt, FileExtStyle, FileExtTheme, FileExtView };

        /// <summary>
        /// This is the same as SpecialApplicationNames without AppObjektgestaltung. Keep both arrays
        /// in step when adding a module.
        /// </summary>
        public static readonly string[] CfgApplicationNames = new[] { AppPit, AppFriedhof, AppWasser };
        /// <summary>
        /// Lists the four module file names; CfgApplicationNames uses the same constants, so a
        /// renamed module file name changes in both arrays.
        /// </summary>
        public static readonly string[] SpecialApplicationNames = new[] { AppPit, AppFriedhof, AppWasser, AppObjektgestaltung };
    }
}
