using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using CynoDor.Fehler;

namespace CynoDor.Gis.SQLServer {
  #region class Common
  // --------------------------------------------------------------------------
  /// <summary>
  /// Implementing SQL Server GIS functionality  
  /// </summary>
  // --------------------------------------------------------------------------
  [ComVisible(false)]
  public class Common : Gis.BaseCommonGis {
  
    #region constructor
    // ---------------------------------------------------------
    // Konstruktor:
    // ---------------------------------------------------------
    public Common() {

      // Marked initialized at once since there is no connection setup to wait for.
      IsInitialized = true;
    } // Common
    #endregion constructor


    /// <summary>
    /// Name der geladenen Datenbank
    /// </summary>
    /// <value>String</value>
    /// <returns>String</returns>
    public override string Name {
      get { throw new NotImplementedException("Name"); }
    } // Name

    /// <value>CynoDor.Gis.IGisCommon.GisTypeEnum</value>
    /// <returns>CynoDor.Gis.IGisCommon.GisTypeEnum</returns>
    public override Gis.IGisCommon.GisTypeEnum GisType {
      get { return Gis.IGisCommon.GisTypeEnum.SQLServer; }
    } // GisType

    /// <summary>
    /// Gibt die abgekuerzte Version des verwendeten
    /// GIS-Systems zurueck
    /// </summary>
    /// <value>String</value>
    /// <returns>String</returns>
    public override string Version {
      get { throw new NotImplementedException("Version"); }
    } // Version

    /// <summary>
    /// Gibt die ausfuehrliche Version des verwendeten
    /// GIS-Systems zurueck
    /// </summary>
    /// <value>String</value>
    /// <returns>String</returns>
    public override string FullVersion {
      get { throw new NotImplementedException("FullVersion"); }
    } // FullVersion

    /// <summary>
    /// Gibt eine Liste der laufenden GIS-Applikationen zurück
    /// </summary>
    /// <value>System.Collections.Generic.List[string]</value>
    /// <returns>System.Collections.Generic.List[string]</returns>
    public override List<string> RunningApplications {
      get { throw new NotImplementedException("RunningApplications"); }
    } // RunningApplications

    /// <summary>
    /// Commands cannot run through this class; callers must check GisType before calling.
    /// </summary>
    public override bool Execute(string command) {
      throw new NotImplementedException("Execute 1");
    }

    public override bool Execute(string command, bool showErrMsg) {
      throw new NotImplementedException("Execute 2");
    }

    public override string ExecuteScalar(string command) {
      throw new NotImplementedException( "ExecuteScalar 1");
    }

    public override string ExecuteScalar(string command, bool showErrMsg) {
      throw new NotImplementedException( "ExecuteScalar 2");
    }

    /// <summary>
    /// Single quotes as for Oracle, but no len( rewrite is offered, since SQL Server accepts len.
    /// </summary>
    public override string HandleQuotes(string val) {
      return  "'" + (val ?? string.Empty).Replace("'", "''") + "'";
    }
  } // end of class Common
  // --------------------------------------------------------------------------
  #endregion class Common

} // end of namespace CynoDor.Gis.SQLServer
