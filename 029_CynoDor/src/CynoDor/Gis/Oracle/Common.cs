/*
 * Oracle variant of the common GIS base. It marks itself initialized on construction and reports
 * the Oracle GIS type. It also adapts SQL text for Oracle by quoting string literals and renaming
 * a length function.
 */
using CynoDor.Fehler.Base;


namespace CynoDor.Gis.Oracle {
  [System.Runtime.InteropServices.ComVisible(false)]
  public class Common : BaseCommonGis {

    public Common() {
      IsInitialized = true;
    }


    public override string Name {
      get { throw new System.NotImplementedException("Name"); }
    }

    public override Gis.IGisCommon.GisTypeEnum GisType {
      get { return Gis.IGisCommon.GisTypeEnum.Oracle; }
    }

    public override string Version {
      get { throw new System.NotImplementedException("Version"); }
    }

    public override string FullVersion {
      get { throw new System.NotImplementedException("FullVersion"); }
    }

    public override System.Collections.Generic.List<string> RunningApplications {
      get { throw new System.NotImplementedException("RunningApplications"); }
    }

    public override bool Execute(string command) {
      throw new System.NotImplementedException("Execute 1");
    }

    public override bool Execute(string command, bool showErrMsg) {
      throw new System.NotImplementedException("Execute 2");
    }

    public override string ExecuteScalar(string command) {
      throw new System.NotImplementedException( "ExecuteScalar 1");
    }

    public override string ExecuteScalar(string command, bool showErrMsg) {
      throw new System.NotImplementedException( "ExecuteScalar 2");
    }

    /// <summary>
    /// Wraps the value in single quotes; single quotes inside the value are doubled.
    /// </summary>
    public override string HandleQuotes(string val) {
      // Doubling a quote is the SQL escape inside a literal, so O'Brien becomes 'O''Brien'. A null
      // value yields '' because concatenating null adds nothing.
      return "'" + (val == null ? null : val.Replace("'", "''")) + "'";
    }

    public string FixSqlCommand(string command) {
      // Plain case-sensitive text replacement of every "len(" with "length(", Oracle's name for
      // string length. It ignores quotes and word boundaries, so "LEN(" is kept and "strlen("
      // becomes "strlength(". A null command throws.
      return command.Replace("len(", "length(");
    }
  } // end of class Common


} // end of namespace CynoDor.Gis.Oracle
