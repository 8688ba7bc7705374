using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace CynoDor.Gis.MapInfo.Mix {
  /// <summary>
  /// MapInfo Mix Common
  /// </summary>
  [ComVisible(false)]
  public class Common : BaseCommonGis {

    // -------------------------------------------------------
    // Konstruktor:
    // -------------------------------------------------------
    public Common() {

      IsInitialized = true;
    }

    /// <summary>
    /// Name der geladenen Datenbank
    /// </summary>
    public override string Name {
      get { throw new NotImplementedException("Name"); }
    } // Name

    public override Gis.IGisCommon.GisTypeEnum GisType {
      get { return Gis.IGisCommon.GisTypeEnum.MapInfoMix; }
    } // GisType

    /// <summary>
    /// Gibt die abgekuerzte Version des verwendeten
    /// GIS-Systems zurueck
    /// </summary>
    public override string Version {
      get { throw new NotImplementedException("Version"); }
    } // Version

    /// <summary>
    /// Gibt die ausfuehrliche Version des verwendeten
    /// GIS-Systems zurueck
    /// </summary>
    public override String FullVersion {
      get { throw new NotImplementedException("FullVersion"); }
    } // FullVersion

    /// <summary>
    /// Gibt eine Liste der laufenden GIS-Applikationen zurück
    /// </summary>
    public override List<String> RunningApplications {
      get {
        throw new NotImplementedException("RunningApplications");
      }
    } // RunningApplications


    /// <summary>
    /// NotSupportedException marks that this back-end has no command execution, so callers should
    /// not retry.
    /// </summary>
    public override Boolean Execute(String command) {
      throw new NotSupportedException("Execute");
    } // Execute

    public override Boolean Execute(String command, Boolean showErrMsg) {
      throw new NotSupportedException("Execute");
    } // Execute

    public override String ExecuteScalar(String command) {
      throw new NotSupportedException("ExecuteScalar");
    } // ExecuteScalar

    public override String ExecuteScalar(String command, Boolean showErrMsg) {
      throw new NotSupportedException("ExecuteScalar");
    } // ExecuteScalar

    /// <summary>
    /// Uses double quotes, unlike the SQL back-ends; embedded double quotes are doubled.
    /// </summary>
    public override String HandleQuotes(String val) {
      return "\"" + val?.Replace("\"", "\"\"") + "\"";
    } // HandleQuotes
  }
}
