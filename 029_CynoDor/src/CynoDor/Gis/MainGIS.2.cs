/*
 * Holds two GIS collaborators, an application object and a data object, so that GIS-specific code
 * can reach both through one IGisMain instance. The application is fixed at construction. The data
 * object can be passed to the two-argument constructor or assigned later through GisData.
 */
using System.Runtime.InteropServices;
using System.Windows.Forms;
using CynoDor.Fehler;

namespace CynoDor.Gis {
  #region class MainGIS
  // --------------------------------------------------------------------------
  /// <summary>
  /// Dies ist die Einstiegsklasse in die GIS-spezifischen Klassen
  /// </summary>
  [ComVisible(false)]
  public class MainGIS : Gis.IGisMain {

    #region constructor
    // ---------------------------------------------------------
    // Konstruktor:
    // ---------------------------------------------------------
    public MainGIS(IGisData gisData, IGisApplication gisApplication)
      : this(gisApplication) {

      // Runs after the chained constructor has stored the application, so both references are set
      // when construction ends.
      this.GisData = gisData;
    } // MainGIS

    // ---------------------------------------------------------
    // Konstruktor:
    // ---------------------------------------------------------
    public MainGIS(IGisApplication gisApplication)  {

      // With this constructor alone, GisData stays null until a caller assigns it.
      _gisApplication = gisApplication;
    } // MainGIS
    #endregion constructor

    // ---------------------------------------------
    // Property GisApplication
    //
    // Propertybeschreibung:
    /// <value>Gis.IGisApplication</value>
    /// <returns>Gis.IGisApplication</returns>
    // ---
    private IGisApplication _gisApplication;

    /// <summary>
    /// There is no setter, so the application can only be set through a constructor.
    /// </summary>
    public IGisApplication GisApplication {
      get { return _gisApplication; }
    } // GisApplication
    // ---------------------------------------------

    // ---------------------------------------------
    // Property GisData
    //
    // Propertybeschreibung:
    /// <value>Gis.IGisData</value>
    /// <returns>Gis.IGisData</returns>
    // ---
    private IGisData _gisData;

    /// <summary>
    /// Unlike GisApplication, this can be replaced at any time.
    /// </summary>
    public IGisData GisData {
      get { return _gisData; }
      set { _gisData = value; }
    } // GisData
    // ---------------------------------------------

  } // end of class MainGIS
    // --------------------------------------------------------------------------
  #endregion class MainGIS

} // end of namespace CynoDor.Gis
