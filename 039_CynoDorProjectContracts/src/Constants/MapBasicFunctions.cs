/*
 * Holds the names of MapBasic routines as string constants. Most values come from nameof and so
 * equal their member names, while AddInLoaded, ClosePlotAndWms and the ALKIS members carry
 * explicit strings that differ from their names.
 */
namespace CynoDor.Project.Contracts.Constants
{
    public static class MapBasicFunctions
    {
        /// <summary>
        /// An explicit literal, so renaming the member leaves the routine name unchanged.
        /// </summary>
        public const string AddInLoaded = "AddIn_Loaded";
        /// <summary>
        /// A nameof value is the member name itself: renaming StoreMapStyle, or any other nameof
        /// member here, also changes the string value.
        /// </summary>
        public const string StoreMapStyle = nameof(StoreMapStyle);
        public const string NativeSearch = nameof(NativeSearch);
        public const string NativeSearchClose = nameof(NativeSearchClose);
        public const string NativeTheme = nameof(NativeTheme);
        public const string NativeStatistic = nameof(NativeStatistic);
        public const string CloseNativeTheme = nameof(CloseNativeTheme);
        /*ORIGINAL->*/
        public const string ClosePlotAndWms = "CloseWmsPlotTempHandler";
        public const string RunMacro = nameof(RunMacro);
        public const string SaveRollback = nameof(SaveRollback);
        public const string ShowHelp = nameof(ShowHelp);
        public const string LabelSelection = nameof(LabelSelection);
        public const string LabelLayer = nameof(LabelLayer);
        public const string StaticLabelButton = nameof(StaticLabelButton);
        public const string StaticLabelSelection = nameof(StaticLabelSelection);
        public const string StaticLabelWindow = nameof(StaticLabelWindow);
        public const string StaticLabelSettings = nameof(StaticLabelSettings);
        public const string StaticLabelRemove = nameof(StaticLabelRemove);
        public const string DesignerLegend = nameof(DesignerLegend);
        public const string OpenWindowLegend = nameof(OpenWindowLegend);
        public const string StyleChangeSelectionAuto = nameof(StyleChangeSelectionAuto);
        /// <summary>
        /// Has the same value as CynoDorCallings.StyleDialog, since both come from nameof on
        /// members named StyleDialog.
        /// </summary>
        public const string StyleDialog = nameof(StyleDialog);
        public const string ExecuteStyleButton = nameof(ExecuteStyleButton);
        public const string Karteikarte = nameof(Karteikarte);
        public const string ShowDeveloperAutoKartei = nameof(ShowDeveloperAutoKartei);
        public const string AutokarteiDirekt = nameof(AutokarteiDirekt);
        /// <summary>
        /// The ALKIS routines use an ALKIS_ prefix with an underscore, which nameof cannot produce
        /// from these member names, hence the literals.
        /// </summary>
        public const string AlkisSucheInit = "ALKIS_SucheInit";
        public const string AlkisSucheBox = "ALKIS_SucheBox";
        public const string AlkisSuchoptionen = "ALKIS_Suchoptionen";
        public const string AlkisSucheFlurstueck = "ALKIS_SucheFlurstueck";
        public const string AlkisSuchePerson = "ALKIS_SuchePerson";
        public const string AlkisSucheAdresse = "ALKIS_SucheAdresse";
        public const string AlkisSucheKombi = "ALKIS_SucheKombi";
        /// <summary>
        /// The value holds the non-ASCII letter ä, so any name it is compared with must contain the
        /// same character.
        /// </summary>
        public const string AlkisSucheTatsächlicheNutzung = "ALKIS_SucheTatsächlicheNutzung";
        public const string AlkisSucheBuchungsblatt = "ALKIS_SucheBuchungsblatt";
        public const string AlkisNachbarnSuchen = "ALKIS_NachbarnSuchen";
        public const string AlkisStatistikGemarkung = "ALKIS_StatistikGemarkung";
        public const string AlkisStatistikGesamtflaeche = "ALKIS_StatistikGesamtflaeche";
        public const string AlkisStatistikNutzungsart = "ALKIS_StatistikNutzungsart";
        public const string AlkisStatistikGemNutzungsart = "ALKIS_StatistikGemNutzungsart";
        public const string AlkisStatistikDatenstand = "ALKIS_StatistikDatenstand";
        public const string AlkisReadLink = "ALKIS_ReadLink";
        public const string AlkisWriteLink = "ALKIS_WriteLink";
        /// <summary>
        /// From here on the values again come from nameof.
        /// </summary>
        public const string DeveloperSearchBox = nameof(DeveloperSearchBox);
        public const string ShowSelection = nameof(ShowSelection);

        /*<-ORIGINAL*/
    }
}
