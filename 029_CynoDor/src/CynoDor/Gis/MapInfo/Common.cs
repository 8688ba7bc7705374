/*
 * Wraps a running MapInfo process, reached over COM, as the GIS back end: it sends MapBasic
 * statements with Do, reads results with Eval, and turns MapInfo's error state into exceptions.
 * The constructor attaches to MapInfo only on first use and stores the connection statically, so
 * every instance drives the same application. Nearly every member goes through MIdo and MIeval,
 * and on failure these ask GetLastException to build the exception from LastErrorCode and
 * LastErrorMessage. The other helpers convert between MapInfo's text results and .NET values,
 * quote strings for MapBasic, and build MapBasic statements for the host program.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using CynoDor.Contracts.Gis;
using CynoDor.Gis;
using CynoDor.Shared;
using CynoDor.Shared.Error;
using MapInfo;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using IOP = System.IO.Path;

namespace CynoDor.Gis.MapInfo
{
    /// <summary>
    /// Not exposed to COM, although it talks to MapInfo through COM.
    /// </summary>
    [ComVisible(false)]
    public class Common : BaseCommonGis
    {
        // # Eigenschaften #
        private static MapInfoApplication _MI;
        
        private static MapInfoApplication MI
        {
            get
            {
                return _MI;
            }
            set
            {
                _MI = value;
            }
        }
        
        public const string SelectionName = "Selection";
        /// <summary>
        /// MapBasic format templates; the {0} and {1} placeholders take the table or window
        /// argument and the attribute number.
        /// </summary>
        internal const string CmdSelInfo = "SelectionInfo({0})";
        internal const string CmdTabInfo = "TableInfo({0}, {1})";
        internal const string CmdMapperInfo = "MapperInfo({0}, {1})";
        /// <summary>
        /// Scratch table name that ExecuteScalar creates and then closes on each call, so a user
        /// table with this name would clash with it.
        /// </summary>
        internal const string TblTmpScalar = "TmpScalar";
        /// <summary>
        /// Rebuilt on each read of RunningApplications.
        /// </summary>
        private List<string> _runningApplications;

        // ## Methoden ##

        public Common()
        {
            Init();
        }

        public string ApplicationPath
        {
            get
            {
                // Directory that holds the attached MapInfo executable.
                return IOP.GetDirectoryName(MI.FullName);
            }
        }

        private static MapInfoApplication GetMapInfoProfessionalObject(int miVersion)
        {
            // The ProgID carries the version suffix, so 1500 asks for "MapInfo.Application.1500";
            // GetObject with a null path attaches to a running instance and throws when none is
            // registered under that name.
            return (MapInfoApplication)Interaction.GetObject(null, string.Format("MapInfo.Application.{0}", miVersion));
        }

        private static MapInfoApplication GetMapInfoRuntimeObject(int miVersion)
        {
            return (MapInfoApplication)Interaction.GetObject(null, string.Format("MapInfo.Runtime.{0}", miVersion));
        }

        private static MapInfoApplication GetMapInfoProfessional64Object(int miVersion)
        {
            return (MapInfoApplication)Interaction.GetObject(null, string.Format("MapInfo.Applicationx64.{0}", miVersion));
        }

        private void Init()
        {
            // Skipped when an earlier instance has already connected, but IsInitialized is still
            // set for this one.
            if (MI == null)
            {
                // First try: Standard-Aufruf 
                try
                {
                    MI = (MapInfoApplication)Interaction.GetObject(null, "MapInfo.Application");
                }
                catch (Exception ex)
                {
                    Globals.Protocol.Write(new WarningException("Info: MapInfo Professional kann nicht automatisch ermittelt werden."));
                }
                // Mit Fallback
                if (MI == null)
                {
                    // Prüfung auf verschiedene Versionsnummern (es wird alle 50 die Versionsnummer erhöht) (1150..1500)
                    var versionsNr = 1150;
                    // Tries the eight suffixes 1150, 1200, … 1500 in order and stops at the first
                    // that answers; failures are ignored silently.
                    do
                    {
                        try
                        {
                            MI = GetMapInfoProfessionalObject(versionsNr);
                            if (MI != null)
                                break;
                        }
                        catch (Exception ex)
                        {
                        }

                        versionsNr += 50;
                    } while (versionsNr <= 1500);
                }

                // Second try: Standard-Aufruf 
                if (MI == null)
                {
                    try
                    {
                        MI = (MapInfoApplication)Interaction.GetObject(null, "MapInfo.Runtime");
                    }
                    catch (Exception ex)
                    {
                        Globals.Protocol.Write(new WarningException("Info: MapInfo Runtime kann nicht automatisch ermittelt werden."));
                    }
                }
                // Mit Fallback
                if (MI == null)
                {
                    // Prüfung auf verschiedene Versionsnummern (es wird alle 50 die Versionsnummer erhöht) (1150..1500)
                    var versionsNr = 1150;
                    do
                    {
                        try
                        {
                            MI = GetMapInfoRuntimeObject(versionsNr);
                            if (MI != null)
                                break;
                        }
                        catch (Exception ex)
                        {
                        }

                        versionsNr += 50;
                    } while (versionsNr <= 1500);
                }
                // Only after all four strategies have failed does construction fail.
                if (MI == null)
                    throw new Exception(Resources.Resources.ERR_0064);

                // Sent once right after connecting; a failure is not reported because showErrMsg
                // is false.
                MIdo("SET PROGRESSBARS OFF", false);

            } // if (MI == null) {

            IsInitialized = true;
        }

        public string Name
        {
            get
            {
                return MI.Name;
            }
        }

        public string Version
        {
            get
            {
                // MI.Version is divided by 100 and shown with one decimal; the comma is replaced
                // so a German culture still gives a dot, e.g. "1500" becomes "15.0".
                return Strings.Format(Conversions.ToDouble(MI.Version) / 100d, "0.0").Replace(",", ".");
            }
        }

        public string FullVersion
        {
            get
            {
                return string.Format("{0} Build {1}", MiFullVersion, MiBuildNumber);
            }
        }

        private string MiFullVersion
        {
            get
            {
                // The integer's digits are split as two, one and one by the picture, so 1234 would
                // print as "12.3.4"; a value that won't convert falls back to 0.
                return Strings.Format(ObjectExtensions.ConvertTo<int>(MI.Eval("SystemInfo(19)"), 0), "##\\.#\\.#");
            }
        }

        private string MiBuildNumber
        {
            get
            {
                return ObjectExtensions.ConvertTo<string>(MI.Eval("SystemInfo(18)"), "");
            }
        }

        public int LastErrorCode
        {
            get
            {
                // These read MapInfo's error state from the most recent command, which
                // GetLastException relies on right after a failed Do or Eval.
                return MI.LastErrorCode;
            }
        }

        public string LastErrorMessage
        {
            get
            {
                return MI.LastErrorMessage;
            }
        }

        /// <summary>
        /// Liste der geöffneten Programmmodule abrufen
        /// </summary>
        public List<string> RunningApplications
        {
            get
            {
                _runningApplications = new List<string>();

                // Each loaded MapBasic program is reduced to its lower-case file name without
                // folder or extension, e.g. a path ending in Tool.MBX gives "tool".
                DMBApplications x = (DMBApplications)MI.MBApplications;

                foreach (DMapBasicApplication item in x)
                {
                    _runningApplications.Add(IOP.GetFileNameWithoutExtension(item.FullName).ToLower());
                }

                return _runningApplications;
            }
        }

        public MapInfoApplication GetMI
        {
            get
            {
                return MI;
            }
        }

        // ## Methoden ##

        /// <summary>
        /// Ausführen einer MapBasic-Anweisung
        /// </summary>
        /// <param name="kom"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public bool MIdo(string kom)
        {
            // Defaults to the throwing mode.
            return MIdo(kom, true);
        }

        /// <summary>
        /// Ausführen einer MapBasic-Anweisung
        /// </summary>
        /// <param name="kom"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public bool MIdo(string kom, bool showErrMsg)
        {
            try
            {
                // Progress bars are turned off before every statement, and a failure doing so is
                // ignored.
                MI.Do("SET PROGRESSBARS OFF");
            }
            catch (Exception ex)
            {
            }

            // With showErrMsg false, a failed statement is swallowed and the method falls through
            // to return false.
            if (!showErrMsg)
            {
                try
                {
                    MI.Do(kom);
                    return true;
                }
                catch (Exception ex)
                {
                }
            }
            else
            {
                if (showErrMsg == true)
                {
                    try
                    {
                        MI.Do(kom);
                        return true;
                    }
                    catch (Exception ex)
                    {
                        // The error is logged and then thrown as the exception built from
                        // MapInfo's error state, so callers get the MapInfo code and message and
                        // not the raw COM error.
                        Exception ex2 = GetLastException(kom, ex);
                        Globals.Protocol.Write(ex2);
                        throw ex2;
                    }
                }
            }
            // Reached only in quiet mode after a failure.
            return false;
        }

        public string MIeval(string kom)
        {
            return MIeval(kom, true);
        }

        public string MIeval(string kom, bool showErrMsg)
        {
            // Quiet mode returns null on failure, so callers must allow for a null result.
            if (!showErrMsg)
            {
                try
                {
                    return MI.Eval(kom);
                }
                catch (Exception ex)
                {
                    return null;
                }
            }
            else
            {
                try
                {
                    return MI.Eval(kom);
                }
                catch (Exception ex)
                {
                    var ex2 = GetLastException(kom, ex);
                    Globals.Protocol.Write(ex2);
                    throw ex2;
                }
            }
        }

        // ## Umwandlung von MapInfo Datentypen ##
        public static bool CastStringToBoolean(string s)
        {
            // Relies on the ToBool extension for the MapBasic text values.
            return s.ToBool();
        }

        public int CastStringToInteger(string s)
        {
            int result = 0;
            try
            {
                // Val reads the leading number with "." as decimal point and ignores the rest, so
                // "12abc" gives 12; Math.Round rounds halves to even ("2.5" gives 2, "3.5" gives
                // 4); a result outside the int range overflows in the checked cast and yields 0.
                result = checked((int)Math.Round(Conversion.Val(s)));
            }
            catch (Exception ex)
            {
                result = 0;
            }
            return result;
        }

        public long CastStringToLong(string s)
        { 
            long result = 0;
            try
            {
                // Same as the integer version, but limited by the long range.
                result = checked((long)Math.Round(Conversion.Val(s)));
            }
            catch (Exception ex)
            {
                result = 0;
            }
            return result;
        }

        public double CastStringToDouble(string s)
        {
            var result = 0.0;
            try
            {
                // Val stops at the first character it can't read, so "1,5" gives 1, not 1.5.
                result = Conversion.Val(s);
            }
            catch (Exception ex)
            {
                result = 0.0;
            }
            return result;
        }

        public string ConvertStringToDate(string value)
        {
            // The value is quoted first so MapBasic gets a string literal, e.g. 01.02.2020 becomes
            // StringToDate("01.02.2020"); MapInfo parses the date, and a failed parse returns null
            // because quiet mode is used.
            value = HandleQuotes(value);
            // Datum als String nach Datum konvertieren (Gis-Datumsformat)
            // Sonst kann es bei einem vertauschten Datum/Monat zu Problemen kommen!
            var stmt = "StringtoDate(" + value + ")";
            return MIeval(stmt, false);
        }

        // Sicherstellen, daß Mapinfo (every country) mit dem Dezimaltrennner "." rechnet und nicht mit ","
        // 1234,56 (de) = 1234.56 (mapinfo)
        public string CastDoubleToString(double d)
        {
            // Formats with the invariant culture so the decimal separator is always ".";
            // on a German culture 1234,56 becomes 1234.56.
            return d.ToString(System.Globalization.CultureInfo.InvariantCulture);
        }

        public Exception GetLastException(string cmd, Exception ex)
        {
            // MapBasic-Fehlermeldungen sind bei einem beliebigen Aktionsaufruf abrufbar.

            var lastErrorMessage = LastErrorMessage;
            var lastErrorCode = LastErrorCode;
            // The listed codes become WarningExceptions that carry the code in ErrorNumber and a
            // German explanation followed by MapInfo's own message; any other code falls through
            // to a plain Exception.
            switch (lastErrorCode)
            {
                case 1311:
                    {
                        var ex2 = new WarningException(lastErrorMessage) { ErrorNumber = lastErrorCode };
                        return ex2;
                    }

                case 1362:
                    {
                        var ex2 = new WarningException(string.Format("Eine Tabelle mit gleichen Namen ist bereits geöffnet.{0}({1})", Environment.NewLine, lastErrorMessage)) { ErrorNumber = lastErrorCode };
                        return ex2;
                    }

                case 1571:
                    {
                        var ex2 = new WarningException(string.Format("Ungültige Sortierspalte. Bitte überprüfen Sie die Konfigurationsdatei der Fachschale.{0}({1})", Environment.NewLine, lastErrorMessage)) { ErrorNumber = lastErrorCode };
                        return ex2;
                    }

                case 1651:
                    {
                        var ex2 = new WarningException(string.Format("Ungültiger Geometrietyp.{0}({1})", Environment.NewLine, lastErrorMessage)) { ErrorNumber = lastErrorCode };
                        return ex2;
                    }

                case 1839:
                    {
                        var ex2 = new WarningException(string.Format("Die Tabelle ist bereits unter einem anderen Namen geöffnet.{0}({1})", Environment.NewLine, lastErrorMessage)) { ErrorNumber = lastErrorCode };
                        return ex2;
                    }

                case 1960:
                    {
                        var ex2 = new WarningException(string.Format("Ungültiger Datentyp bei einer Tabellenspalte. Bitte überprüfen Sie ihre Einstellungen im Management.{0}({1})", Environment.NewLine, lastErrorMessage)) { ErrorNumber = lastErrorCode };
                        return ex2;
                    }

                case 1966:
                    {
                        var ex2 = new WarningException(string.Format("Die Relationsstruktur wurde von einem anderen Anwender verändert. Bitte laden Sie die Gruppe neu.{0}({1})", Environment.NewLine, lastErrorMessage)) { ErrorNumber = lastErrorCode };
                        return ex2;
                    }
                case 2782:
                    {
                        var ex2 = new WarningException(string.Format("Fehler beim Öffnen des Tileservices{0}({1})", Environment.NewLine, lastErrorMessage)) { ErrorNumber = lastErrorCode };
                        return ex2;
                    }
            }

            Exception res;
            // Detected from the text of the COM error, compared ignoring case, and given a hint
            // that a graphic object is missing; both general forms keep the failing command and
            // wrap the original exception.
            if (ex.Message.ContainsIC("nicht initialisierte object-Variable"))
            {
                res = new Exception($"{cmd} - Für diese Funktion fehlt das benötigte graphische Objekt. (ErrorCode: {LastErrorCode}, ErrorMessage: {lastErrorMessage})", ex);
            }
            else
                res = new Exception($"{cmd} (ErrorCode: {LastErrorCode}, ErrorMessage: {lastErrorMessage})", ex);
            return res;
        }

        public override string HandleQuotes(string val)
        {
            if (val == null)
                return "\"\"";
            // Doubles embedded quotes and wraps the result, so a"b becomes "a""b"; null becomes an
            // empty literal.
            return "\"" + val.Replace("\"", "\"\"") + "\"";
        }

        public bool ExportWorkspace(string fName, int windowId)
        {
            // The window id fills both the window and DEFAULT slots; MI.Do is called directly, so
            // an error propagates as the raw COM exception and the method returns true only on
            // success.
            MI.Do(string.Format("Save MWS Window ({0}) DEFAULT {1} AS {2}", windowId, windowId, HandleQuotes(fName)));
            return true;
        }

        public void CloseQueryTab()
        {
            // Query-Tab entfernen
            var query = MIeval(string.Format(CmdSelInfo, 2));
            // The table is closed only when the selection names a table and TableInfo attribute 3
            // for it returns 2; an answer that won't parse becomes -1 and is skipped.
            if (!query.IsEmpty() && MIeval(string.Format(CmdTabInfo, query, 3)).ConvertToInt(-1) == 2)
            {
                MIdo(string.Format("Close Table {0}", query));
            }
        }

        /// <summary>
        /// Versucht den übergebenen Befehl auszuführen.
        /// </summary>
        /// <param name="command"></param>
        /// <param name="showErrMsg"></param>
        /// <returns></returns>
        public bool Execute(string command, bool showErrMsg = true)
        {
            // Same behaviour and return value as MIdo.
            return MIdo(command, showErrMsg);
        }

        /// <summary>
        /// Skalaren Abfragewert, z.B.: select count(*) abfragen
        /// </summary>
        /// <param name="command"></param>
        /// <param name="showErrMsg"></param>
        /// <remarks></remarks>
        public string ExecuteScalar(string command, bool showErrMsg = true)
        {
            try
            {
                // The query is sent to the scratch table, e.g. "Select Count(*) From T" becomes
                // "Select Count(*) From T INTO TmpScalar NOSELECT Fetch First from TmpScalar", and
                // the first column of the first row is returned.
                MIdo(string.Format("{0} INTO {1} NOSELECT Fetch First from {2}", command, TblTmpScalar, TblTmpScalar), showErrMsg);
                return MIeval("tmpScalar.col1", showErrMsg);
            }
            finally
            {
                // Runs even when the query or Eval failed, and quietly, so a missing scratch table
                // does not hide the first error.
                MIdo(string.Format("Close Table {0}", TblTmpScalar), false);
            }
        }

        public string ProjektionsClause(Contracts.Gis.IGis.GisProjection projektion)
        {
            // Each supported projection maps to a fixed MapBasic CoordSys clause with metres as
            // unit; any other enum value throws NotImplementedException.
            switch (projektion)
            {
                case Contracts.Gis.IGis.GisProjection.NichtWeltMeter:
                    {
                        return string.Format("CoordSys NonEarth Units {0}", HandleQuotes("m"));
                    }
                case Contracts.Gis.IGis.GisProjection.Gk1:
                    {
                        return string.Format("CoordSys Earth Projection 8, 1000, {0}, 3, 0, 1, 1500000, 0", HandleQuotes("m"));
                    }
                case Contracts.Gis.IGis.GisProjection.Gk2:
                    {
                        return string.Format("CoordSys Earth Projection 8, 1000, {0}, 6, 0, 1, 2500000, 0", HandleQuotes("m"));
                    }
                case Contracts.Gis.IGis.GisProjection.Gk3:
                    {
                        return string.Format("CoordSys Earth Projection 8, 1000, {0}, 9, 0, 1, 3500000, 0", HandleQuotes("m"));
                    }
                case Contracts.Gis.IGis.GisProjection.Gk4:
                    {
                        return string.Format("CoordSys Earth Projection 8, 1000, {0}, 12, 0, 1, 4500000, 0", HandleQuotes("m"));
                    }
                default:
                    {
                        throw new NotImplementedException(" ProjectionsClause");
                    }
            }
        }

        /// <summary>
        /// Setzt die Grenze der Tabelle auf den „Bounds“-Wert der Tabelle.
        /// </summary>
        /// <param name="tblName">Der Tabellenname</param>
        /// <remarks></remarks>
        public void SetTableBounds(string tblName)
        {
            try
            {
                // The text from TableInfo is run as the rest of a Set statement; any failure,
                // including one that MIdo has already logged, is swallowed and the bounds stay
                // unchanged.
                var bounds = MIeval(string.Format(CmdTabInfo, tblName, 29));
                MIdo(string.Format("Set {0}", bounds));
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Setzt die Einheit für die Measure-Funktion
        /// </summary>
        /// <param name="unit">Distanzeinheit: m, Meter, km, Kilometer, mi, Miles</param>
        /// <remarks></remarks>
        /// <example></example>
        public void SetDistanceUnit(string unit = "m")
        {
            try
            {
                // An invalid unit is logged by MIdo but does not reach the caller, because its
                // exception is caught here.
                MIdo(string.Format("Set Distance Units {0}", HandleQuotes(unit)));
            }
            catch (Exception ex)
            {
            }
        }

        public void RunMenuCommandId(int id)
        {
            // Goes straight to MI.Do, so the progress bar reset and the MapInfo error mapping of
            // MIdo are skipped, and failures surface as COM exceptions.
            MI.Do(string.Format("Run Menu Command ID {0}", id));
        }
    }
}
