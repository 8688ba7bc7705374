/*
 * Adapts a MapInfo Professional session to the IGisApplication contract by turning each query and
 * action into MapBasic text, sent through the Common helper (Mido, MiEval, Execute) or straight to
 * the COM object returned by MI(). Nested wrappers for windows, mappers, layers, group layers and
 * tables hold only an id, a position or a name, and ask MapInfo again on most property reads; only
 * a few values such as ids, names and layer bounds are cached. Application keeps one cached window
 * and one cached mapper, and each mapper keeps one cached layer and one cached group layer; asking
 * for a different one replaces the cached object. Public positions are 0-based and are shifted by
 * one for the 1-based MapBasic functions. Menus and button pads are not run here but assembled as
 * MapBasic create statements and stored in globals of the running MapBasic application.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using MapInfo;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

using CynoDor.Contracts.Gis;
using CynoDor.Contracts.Gis.Geometry;
using CynoDor.Gis;
using CynoDor.Shared.Error;
using CynoDor.Resources;
using CynoDor.Shared;
using CynoDor.Shared.Constants;

namespace CynoDor.Gis.MapInfo
{
  /// <summary>
  /// Implementiert das Interface IGisApplication.
  /// </summary>
[ComVisible(false)]
public class Application : BaseApplicationGis
{

	#region *** STATIC  ************************************************

	#endregion STATIC 

	#region *** FIELDS *************************************************

	/// <summary>
	/// Single-slot cache for the last window asked for through Window(int). Window(-1) clears it
	/// and a request for another position replaces it, so a caller still holding an earlier result
	/// has an object that Application no longer tracks.
	/// </summary>
	private WindowInfo _winInfo = null;
	/// <summary>
	/// Created on first use by Windows and then reused; it holds only a back reference, so reusing
	/// it carries no stale window data.
	/// </summary>
	private WindowsInfo _windowsInfo = null;
	/// <summary>
	/// Single-slot mapper cache shared by Map(int), Map(string), CurrentMap and CurrentMapAlias.
	/// Setting CurrentMapAlias to an empty value clears it, so the next CurrentMap call resolves
	/// the front map again.
	/// </summary>
	private MapperInfo _maperInfo = null;

	/// <summary>
	/// Every MapBasic call goes through this helper: Mido, MiEval, MI(), Execute and the version
	/// properties all delegate to it. It is created once in the constructor and shared by all
	/// nested wrappers through their Application reference.
	/// </summary>
	private readonly Common _miCommonGis = null;

    /// <summary>
    /// Cached result of CynoDorApplicationName. It stays null while no matching MapBasic
    /// application is found, so the search runs again on the next read.
    /// </summary>
    private string _cynodorApplicationName = null;

    // save current map 
    private string _currentMapAlias = null;

    /// <summary>
    /// Looked up first as an exact application name, and used as the name prefix when that exact
    /// lookup finds nothing.
    /// </summary>
    private const string CynoDorName = "CynoDor";

	private IGisApplication.ITables _tblsInfo = null;

	#endregion FIELDS

	#region *** PROPS / square brackets ********************************
	#endregion PROPS

	#region *** PROPS / squiggly brackets ********************************

	public string ApplicationPath { get {return MiCommonGis.ApplicationPath;} }

    /// <summary>
    /// Der Name der run-time Applikation "Gasnetz"
    /// </summary>
    private string CynoDorApplicationName
    {
      get
      {

        // The exact name is tried first. Only when Item returns null are all loaded MapBasic
        // applications scanned, and the file name without path and extension of the first whose
        // name starts with CynoDorName is used. Example: a FullName ending in CynoDorTest.mbx
        // gives "CynoDorTest".
        if (_cynodorApplicationName == null)
        {
          DMBApplications MbApps = (DMBApplications)MI().MBApplications;
          if (MbApps.Item(CynoDorName) != null)
            _cynodorApplicationName = CynoDorName; 
          else //XP --> versteckter Applikationsname
          {
            foreach (DMapBasicApplication dmbApp in (DMBApplications)MI().MBApplications)
            {
              var app1 = Path.GetFileNameWithoutExtension(dmbApp.FullName);
              if (app1.StartsWithIC(CynoDorName))
              {
                _cynodorApplicationName = app1;
                break;
              }
            }
          }
        }
        return _cynodorApplicationName;
      }
    }


    /// <summary>
    /// Liefert den Status von Application.UseWindowsHandler aus den MI-Globals
    /// </summary>
    public override bool DisableWindowHandler
    {
      get
      {
        try
        {
          // Reads the MapBasic global DisableWindowHandler of the application found by
          // CynoDorApplicationName. A missing application or global gives false, and any COM error
          // is caught, recorded and cleared through the VB ProjectData calls, which also gives
          // false.
          DMapBasicApplication MbApp = (DMapBasicApplication)((DMBApplications)MI().MBApplications).Item(this.CynoDorApplicationName);
          if (MbApp != null)
          {

            DMBGlobal MbGlob = (DMBGlobal)((DMBGlobals)MbApp.MBGlobals).Item("DisableWindowHandler");
            if (MbGlob != null && MbGlob.Value.ToBool())
            {
              return true;
            }
          }
          return false;
        }
        catch (Exception ex)
        {
          ProjectData.SetProjectError(ex);
          Exception e = ex;
          ProjectData.ClearProjectError();
          return false;
        }
      }
      set
      {
        try
        {
          // Writes "T" or "F" into the same global. When the application or the global is missing
          // nothing is written, and errors are swallowed as in the getter, so a failed write goes
          // unnoticed by the caller.
          DMapBasicApplication MbApp = (DMapBasicApplication)((DMBApplications)MI().MBApplications).Item(this.CynoDorApplicationName);
          if (MbApp != null)
          {

            DMBGlobal MbGlob = (DMBGlobal)((DMBGlobals)MbApp.MBGlobals).Item("DisableWindowHandler");
            if (MbGlob != null)
            {
              if (value)
                MbGlob.Value = "T";
              else
                MbGlob.Value = "F";
            }
          }
        }
        catch (Exception ex)
        {
          ProjectData.SetProjectError(ex);
          Exception e = ex;
          ProjectData.ClearProjectError();
        }
      }
    }

	public override IGisApplication.IWindows Windows
	{
		get
		{
			if (_windowsInfo == null)
				_windowsInfo = new WindowsInfo(this);

			return _windowsInfo;
		}
	}

    /// <summary>
    /// Alle Anwendungen, die unter dem gleiche Prozess ausgeführt werden.
    /// </summary>
    /// <value>The running applications.</value>
    public override List<string> RunningApplications
    {
      get
      {
        return this.MiCommonGis.RunningApplications;
      }
    }

    /// <summary>
    /// Liefert die Map-Id des Projektgebiets-Fenster
    /// </summary>
    public override string ProjektWindowId
    {
      get
      {
        // Window(-1) drops the cached wrapper first, so the loop builds fresh WindowInfo objects
        // from the current window list instead of reusing one whose position may now belong to
        // another window.
        Window(-1);
        var count = Windows.Count;
        
        // Positions are 0-based here. Window(i) caches the wrapper for i, so the repeated
        // Window(i) calls within one iteration reuse the same object. The first map window whose
        // close button is off is taken as the project window; null when no map window qualifies.
        for (var i = 0; i < (count); i++)
        {
          if (Window(i).Typ == IGisApplication.IWindow.WindowTyp.Map)
          {
            if (!Window(i).ShowCloseButton)
              return Window(i).Id;
          }
        }
        return null;
      }
    }
    
	/// <summary>
	/// Der Code der letzten Exception.
	/// </summary>
	/// <returns>Hex-Code</returns>
	public int LastErrorCode { get { return MiCommonGis.LastErrorCode; } }

	/// <summary>
	/// Die letzte Exception.
	/// </summary>
	/// <returns>Liefert die Message der letzten exception.</returns>
	public string LastErrorMessage { get { return MiCommonGis.LastErrorMessage; } }

	public override IGisApplication.ITables Tables
	{
		get
		{
			if (_tblsInfo == null)
				_tblsInfo = new TablesInfo(this);

			return _tblsInfo;
		}
	}

	#endregion PROPS
	
	#region *** CTOR / DTOR ********************************************

    /// <summary>
    /// Common is created here and kept for the object's lifetime; the readonly field means all
    /// wrappers reach the same helper.
    /// </summary>
    public Application() { _miCommonGis = new Common(); }

    #endregion CTOR / DTOR

	#region *** METHODS ************************************************

	/// <summary>
	/// Position -1 clears the cache and returns null. Any other value reuses the cached wrapper
	/// only when its Num matches; otherwise WindowInfo decides whether the number is a 0-based
	/// position (below 100) or a window id. Example: Window(2) twice returns the same object, then
	/// Window(3) replaces it.
	/// </summary>
	public override IGisApplication.IWindow Window(int winNum)
	{
		if (winNum == -1)
			_winInfo = null;
		else if (_winInfo == null || _winInfo.Num != winNum)
			_winInfo = new WindowInfo(winNum, this);

		return _winInfo;
	}

    /// <summary>
    /// Asking for another id replaces the shared mapper, so the previous mapper's cached title,
    /// layer and group layer wrappers are dropped with it.
    /// </summary>
    public override IGisApplication.IMapper Map(int id)
	{
		// _id, not Id: a mapper cached by name has id 0 and its Id throws.
		if (_maperInfo == null || _maperInfo._id != id)
			_maperInfo = new MapperInfo(this, id);

		return _maperInfo;
	}

    /// <summary>
    /// The name check uses StrCmp with a binary comparison. Reading Name on a mapper cached by id
    /// asks MapInfo for its window title, so this check itself issues a query. A wrapper created
    /// here has no id, so its Id and every member built on it throw until Map(int) replaces it.
    /// </summary>
    public override IGisApplication.IMapper Map(string mapperName)
	{
		if (_maperInfo == null || StringType.StrCmp(_maperInfo.Name, mapperName, false) != 0)
			_maperInfo = new MapperInfo(this, mapperName);

		return _maperInfo;
	}
    /// <summary>
    /// Liefert die Id des aktiven Mapperfensters
    /// </summary>
    public override IGisApplication.IMapper CurrentMap()
	{
    // if only a geogramm is loaded, than FrontMap is 0
    if (_maperInfo == null)
		{
      // Resolution happens only when nothing is cached; a cached mapper is returned as is even if
      // another map is now in front. The FrontMapAlias text is parsed to an int; null or
      // non-numeric text leaves id 0, no mapper is created, and the result can be null.
      int id = 0;
		  int.TryParse(this.FrontMapAlias(), out id);
      if (id > 0)
				Map(id);
        
		}

		return _maperInfo;
  }

    // save current map alias in RAM
    public override string CurrentMapAlias{
      get{
        // The alias is the cached mapper's id as text, read once and then kept; it needs
        // CurrentMap to return a mapper that has an id.
        if (_currentMapAlias == null) _currentMapAlias = CurrentMap().Id.ToString();
        return _currentMapAlias;  
      }
      set{
        // A changed, non-empty value must be integer text, since int.Parse switches the shared
        // mapper to that id. An empty value clears the cached mapper on every set, even when
        // unchanged, so the next CurrentMap call re-resolves the front window. Example: "17" calls
        // Map(17); "" sets _maperInfo to null.
        if (StringType.StrCmp(_currentMapAlias, value, false) != 0) {
          _currentMapAlias = value;
          if (value.IsNotEmpty()) Map(int.Parse(value));
        }
        
        if (value.IsEmpty()) _maperInfo = null;
        
      }
    }


    


	/// <summary>
	/// Liefert die Id des aktiven Mapperfensters
	/// </summary>
	public override string FrontMapAlias()
	{
    String wId = null;
        
    // The front window wins when it is a mapper. Otherwise the window cache is cleared and windows
    // are scanned in position order for the first mapper, whose id is returned; null when there
    // are no windows or no mapper.
    if (FrontWindowIsMap(ref wId))
		{
        return wId;
		}
    else  //The returned window needs to be a frontmost mapper
    {
      var nWnds = Windows.Count;
      if (nWnds > 0)
      {
        this.Window(-1);
        for (var i = 0; i < nWnds; i++)
        {
          var gp = this.Window(i);
          if (gp.Typ == IGisApplication.IWindow.WindowTyp.Map)
          { 
            return gp.Id; 
          }
        }
      }
      return null;
    }
	}

	/// <summary>
	/// Zeigt die Auswahl des aktiven Layers im vorderen Mapperfenster an.
	/// </summary>
	/// <param name="mapId">Die Id der Karte.</param>
	/// <returns>Das Ergebnis (true/false).</returns>
    public override Boolean ShowSelection(string mapId, double minZoom)
    {

		// Starts at "0", which keeps the minimum-zoom step below from running unless a map window
		// or a single point supplies a value.
		var mapZoom = "0";
    string tmpSelection = System.IO.Path.Combine(Path.GetTempPath(), "tmpShowSelection.TAB");
    
    string selName, sQry, mapperId;
		bool isSelCopy = false;
		double dZoom;
		bool retValue;
try	{
		// The selection's name and object count are read first. An empty or non-mappable selection
		// throws InfoException before any map command; the finally block still runs, turning
		// redraw back on and closing query tables.
		selName = MiEval($"SelectionInfo({1})");

    int MiSelNum = MiEval($"SelectionInfo({3})").ToInteger();

    if (MiSelNum < 1)
      throw new InfoException("Keine Auswahl gefunden!");

    sQry = $"TableInfo({selName}, {5})";
    if (!MiEval(sQry).ToBool())
      throw new InfoException("Die Auswahl ist nicht kartierbar!");

    // An empty mapId leaves the window clause out of the map commands; mapId "12" gives "Window
    // 12".
    mapperId = !mapId.IsNotEmpty() ? "" : ("Window " + mapId);

    // Redraw is turned off before the helper layer is added and zoomed; the finally block turns it
    // on again on every path, including exceptions.
    Mido($"set map {mapperId} redraw off");

    // Spezialfall Cosmetic Layer
		if (Strings.Left(Strings.LCase(selName), 8) == "cosmetic")
		{
			// For a selection on a cosmetic layer, the selection is committed to a temporary TAB
			// file, reopened as tmpShowSelection and selected again, and that copy becomes the
			// layer added below. The Close Table first clears a copy left open by an earlier call.
			Mido($"Close Table {"tmpShowSelection"}");
			isSelCopy = true;
			sQry = $"Commit Table {"Selection"} As {HandleQuotes(tmpSelection)} ";
			sQry += $"Open Table {HandleQuotes(tmpSelection)} As {"tmpShowSelection"} ";
			sQry += $"Select * from {"tmpShowSelection"} ";
      Mido(sQry);
    }

    // Adds the selection as a layer and zooms to its extent; both the zoom and the removal that
    // follows address layer 1, the position the added selection is taken to have. Afterwards the
    // map keeps the new view but not the helper layer.
    Mido($"Add Map {mapperId} Layer selection Set Map Zoom Entire Layer 1");

		if (isSelCopy)
			Mido($"Close Table {"tmpShowSelection"}");
		else
      Mido("remove map layer 1");
    
    // Without a mapId the front or first mapper from GetMapperWindowId is used. Only a real map
    // window, not "0", sets distance units to metres, reads the current zoom and brings the window
    // to the front; otherwise mapZoom stays "0".
    if(string.IsNullOrEmpty(mapId)) mapId = this.GetMapperWindowId();
    if (!string.IsNullOrEmpty(mapId) && (StringType.StrCmp(mapId, "0", false) != 0)
				&& Window(mapId.ToInteger()).Typ == IGisApplication.IWindow.WindowTyp.Map)
		{
			// Distanzeheit
			Mido($"Set Distance Units {HandleQuotes("m")} ");

			// mapZoom über Mapperinfo einlesen
			mapZoom = MI().Eval($"MapperInfo({mapId}, {1})");

      // Sich das "gute" Fenster in den Vordergrund holen
      Mido($"Set Window {mapId} FRONT",false);
		}

		// Fall: Punkt-Objekt -> Zoom = 1
		if ((MiSelNum == 1) && 
        (StringType.StrCmp(MiEval("selection.obj", false), "Point", false) == 0))
		{
			// Exactly one selected object whose type evaluates to "Point" forces zoom 1, so a
			// given minimum zoom above 1 is applied to it.
			mapZoom = "1";
		}

		dZoom = double.Parse(mapZoom, Globals.CultureInfoEn);

		// A minZoom below 1 asks for a derived minimum: 60 for a zoom under 20,
		// 20*sqrt(zoom-20)+60 below 490, otherwise 1. Example: zoom 120 gives 20*10+60 = 260, so
		// the map is set to 260 m; zoom 500 gives a minimum of 1 and nothing changes.
		// ShowSelection(mapId) passes 1.0, so there only zooms below 1 are widened.
		if (dZoom > 0)
		{
			if (minZoom < 1.0)
			{
				if (dZoom < 20)
					minZoom = 60.0;
				else if (dZoom < 490)
					minZoom = 20 * Math.Pow(dZoom - 20, 0.5) + 60;
				else
					minZoom = 1.0;
			}

			// Only widens the view, never narrows it. The number is formatted with the current
			// culture, so a decimal comma is replaced by a dot for the command, e.g. 293,5 becomes
			// 293.5.
			if (dZoom < minZoom)
				MI().Do($"Set Map {mapperId} Zoom {minZoom.ToString().Replace(",", ".")} Units {'"'}m{'"'}");
		}

    // Set only when no step threw; failures propagate to the caller after the finally block.
    retValue = true;
	}
    finally
    {
        // Set Redraw Off angehängt. Entsprechend auch aus Fehlerfall wieder auf "ON" stellen  
        Mido("Set Map Redraw ON", false);
        // Runs on every path as well, after redraw is turned back on.
        this.CloseQueryTab();
    }

		return retValue;
	}

    public override Boolean ShowSelection(string mapId)
	{
		return ShowSelection(mapId, 1.0);
	}
    public override void ShowMinus()
    {
       // Doubles the zoom of the front or first mapper and updates the window in one command;
       // MapperInfo attribute 1 is the same value MapperInfo.Zoom reads. Example: zoom 400 becomes
       // 800. Nothing is sent when no mapper is found.
       var mapId  = this.GetMapperWindowId();
       if(!mapId.IsNull())
       {
        string command =$"set map window {mapId} zoom (mapperinfo({mapId}, 1) * 2) Update window {mapId}";
        this.Mido(command); 
       }
    }
    public override void ShowPlus()
    {
      // Same lookup as ShowMinus but halves the zoom, e.g. 400 becomes 200.
      var mapId  = this.GetMapperWindowId();
       if(!mapId.IsNull())
       {
        string command =$"set map window {mapId} zoom (mapperinfo({mapId}, 1) / 2) Update window {mapId}";
        this.Mido(command); 
       }
    }

	public override Boolean InitMenu(string rootMenu, List<IGisApplication.MenuItem> menuList)
	{

    bool ret = false;
		
		// A null list counts as success. Only the sub-items of the first entry are turned into
		// menu entries under a menu named rootMenu; AddSubMenuItems prepends each submenu's own
		// create statement, so child menus are defined before the menus that refer to them.
		if (menuList == null)
			return true;

    var oSB = new System.Text.StringBuilder();
    oSB.AppendFormat("create menu \"{0}\" as ", rootMenu);

		AddSubMenuItems(menuList[0].SubItems, ref oSB);
		// Drops the comma that AddSubMenuItems leaves after the last entry.
		oSB.Remove(oSB.ToString().LastIndexOf(","), 1);

    try
    {
        // The button pad is built from the same list; its failures are swallowed here so they
        // never stop the menu from being stored.
        InitToolStrip(rootMenu, menuList);
    }
    catch (Exception ex)
    {
        ProjectData.SetProjectError(ex);
        ProjectData.ClearProjectError();
    }

		try
		{
      // Die Applikation finden.
      DMapBasicApplication MbApp = (DMapBasicApplication)((DMBApplications)MI().MBApplications).Item(rootMenu);

			if (MbApp != null)
			{
				// Das Applikationsglobal finden
        DMBGlobal MbGlob  = (DMBGlobal)((DMBGlobals)MbApp.MBGlobals).Item("MenuString");
				
				if (MbGlob != null)
				  MbGlob.Value = oSB.ToString();

			 }

       ret = true;
		}
      catch (Exception ex)
      {
         Globals.Protocol.Write (ex);
         ProjectData.SetProjectError (ex);
         ProjectData.ClearProjectError ();
      }

    return ret;
  }


	/// <summary>
	/// Appends one entry per item, each ending in a comma. Trace: root "R" with leaf A (Makro, id
	/// 5) and submenu S holding leaf B (Search, id 0) gives: create menu "S" as "B" Calling
	/// RunDevMenu create menu "R" as "A" id 5 Calling RunDevMakro,"S" as "S", and InitMenu then
	/// removes the final comma.
	/// </summary>
	private void AddSubMenuItems(List<IGisApplication.MenuItem> subItems, ref StringBuilder sb)
	{
		if (subItems == null || subItems.Count == 0)
			return;

    foreach (IGisApplication.MenuItem item in subItems)
    {
			if (item.SubItems != null)
			{
        var sbTemp = new System.Text.StringBuilder();
				sbTemp.AppendFormat("create menu \"{0}\" as ", item.Name);
				AddSubMenuItems(item.SubItems, ref sbTemp);
				sbTemp.Remove(sbTemp.ToString().LastIndexOf(","), 1);

				// A submenu entry lists its name twice in the parent, and the child's complete
				// create menu statement is inserted at the very start of sb, so deeper menus end
				// up first in the string.
				sb.AppendFormat("\"{0}\" as \"{0}\",", item.Name);
				sb.Insert(0, sbTemp.ToString() + " ");
			}
			else
			{

				// Separators get neither a name nor an id; their call text "(-" alone forms the
				// entry.
				if (item.Typ != IGisApplication.MenuItemTyp.Seperator)
				{
					sb.AppendFormat("\"{0}\" ", item.Name);

          // Seperators haben immer Id 0. 
          // Und wenn andere Items immer ID 0 haben, dann gibt es unter UFO zu Fehlermeldungen,
          // wenn Menu-Items über IsChecked resp. IsEnabled manipuliert werden. Unter Mapinfo läuft das bisher,
          // aber wird vorerst trotzdem aus Konsistenzgründen in die ID geschrieben...       
          if (item.Id != 0)
            sb.AppendFormat("id {0} ", item.Id);

         }

				// Every entry, separator or not, ends with a comma; the caller strips the last
				// one.
				sb.Append(GetMenuItemCall(item) + ",");
			}
		}
	}

	/// <summary>
	/// Maps an item type to its MapBasic calling clause. Search and FileCard share RunDevMenu;
	/// StaticLabel and any type not listed yield an empty string, which leaves the entry without a
	/// handler.
	/// </summary>
	private string GetMenuItemCall(IGisApplication.MenuItem item)
	{
		string retString = "";

		switch (item.Typ)
		{
			case IGisApplication.MenuItemTyp.Search:
			case IGisApplication.MenuItemTyp.FileCard:
				retString = "Calling RunDevMenu";
				break;
			case IGisApplication.MenuItemTyp.Seperator:
				retString = "\"(-\"";
				break;
			case IGisApplication.MenuItemTyp.Makro:
				retString = "Calling RunDevMakro";
				break;
			case IGisApplication.MenuItemTyp.StaticLabel:
				break;
			case IGisApplication.MenuItemTyp.StaticLabelSelection:
        retString = "Calling StaticLabelSelection";
				break;
			case IGisApplication.MenuItemTyp.StaticLabelWindow:
        retString = "Calling StaticLabelWindow";
				break;
			case IGisApplication.MenuItemTyp.StaticLabelSettings:
        retString = "Calling StaticLabelSettings";
        break;
		}
		return retString;
	}

	public override void RunMenuCommand(int cmdId)
	{
    // Fall: Lables, Tooltips, ...
		if (cmdId == 0)
			return;

		// Any non-zero id is run as a menu command through Common.Execute, with error messages
		// shown.
		MiCommonGis.Execute("Run menu command id " + cmdId, true);
	}

	/// <summary>
	/// Initiiert den Buttonpad.
	/// </summary>
	private Boolean InitToolStrip(string padName, List<IGisApplication.MenuItem> menuList)
	{
        bool ret = false;
		// Built like the menu but from buttons; the result is stored in the BtnString global of
		// the MapBasic application named padName. A missing application or global still returns
		// true; only an exception returns false, and it is swallowed.
		if (menuList == null)
			return true;

		var sb = new StringBuilder();
		sb.AppendFormat("create buttonpad \"{0}\" as ", padName);

		// Only the first entry's sub-items and their descendants are visited; buttons are
		// concatenated with no separator between them.
		foreach (var item in menuList[0].SubItems)
			AddToolButton(item, ref sb);

		try
		{
			// die Applikation finden
			var mbApp = (DMapBasicApplication)((DMBApplications)MI().MBApplications).Item(padName);

			if (mbApp != null)
			{
				// das Applikationsglobal finden
				var mbGlob = (DMBGlobal)((DMBGlobals)mbApp.MBGlobals).Item("BtnString");
        
				if (mbGlob != null)
					mbGlob.Value = sb.ToString();
			}
            ret = true;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			ProjectData.ClearProjectError();
		}
        return ret;
	}

	/// <summary>
	/// fügt Knöpfe des Buttonpads hinzu
	/// </summary>
	private void AddToolButton(IGisApplication.MenuItem item, ref StringBuilder sb)
	{
		// Only items with a positive IconId and a non-empty IconDll become push buttons; other
		// items add nothing but their sub-items are still visited. Example: Id 7, IconId 3,
		// IconDll "x.dll", ToolTip "Zoom" gives pushbutton ID 7 icon 3 File "x.dll" helpmsg
		// "Zoom\nZoom" calling RunDevBtnPad, with the tooltip written twice around a literal
		// backslash-n.
		if (item.IconId > 0 && StringType.StrCmp(item.IconDll, "", false) != 0)
		{
			sb.Append("pushbutton ");

			// ID="" hatte Mapinfo noch ins Button-Menu geschrieben, was Probleme bereitet. Deswegen Anpassung.
      if (item.Id > 0)
				sb.AppendFormat("ID {0} ", item.Id);

      sb.AppendFormat("icon {0} File \"{1}\" ", item.IconId, item.IconDll);

      if (StringType.StrCmp(item.ToolTip, "" , false) != 0)
				sb.AppendFormat("helpmsg \"{0}\\n{0}\" ", item.ToolTip);

      sb.Append("calling RunDevBtnPad ");
		}

		if (item.SubItems != null && item.SubItems.Count > 0)
		{
			foreach (var subitem in item.SubItems)
				AddToolButton(subitem, ref sb);
		}
	}

	/// <summary>
	/// Liefert den Windows-Handle des Applikationsfensters
	/// </summary>
	public IntPtr WindowHandle()
	{
		// The answer is parsed as a 32-bit int and wrapped; text that isn't an integer throws
		// FormatException.
		var sStr = MiEval("SystemInfo(9)");
		return new IntPtr(int.Parse(sStr));
	}

	/// <summary>
	/// Liefert die WindowId des Mapper-Fensters geliefert.
	/// </summary>
	public string GetMapperWindowId()
	{
    String wId = null;
        
    // Same preference as FrontMapAlias, but the scan asks MapInfo directly with the 1-based
    // WindowID(i) and a type test against "1", the code WindowInfo.Typ maps to Map, so the window
    // cache is left untouched.
    if (FrontWindowIsMap(ref wId))
		{
     
        return wId;
    
		}

		int nWnds = Windows.Count;
    for (var i = 1; i <= nWnds; i++)
		{
			wId = MiEval("WindowID(" + i + ")");
			if (StringType.StrCmp(MiEval("windowinfo(" + wId + ", 3)"), "1", false) == 0)
				return wId;
		}
		return null;
	}

	/// <summary>
	/// Liefert die Fensternummer anhand der Fenster-Id.
	/// </summary>
	public int GetWinNum(string winId)
	{
		// Converts a window id to a 0-based position by comparing each 1-based WindowID; an
		// unknown id returns 0, the same value as the first window.
		var count = Windows.Count;

		for (var i = 1; i <= count; i++)
		{
			if (StringType.StrCmp(MiEval("WindowID(" + i + ")"), winId, false) == 0)
				return i - 1;
		}

		return 0;
	}

	private bool FrontWindowIsMap(ref string mapperId)
	{
		// The out value is reset before anything is read. A FrontWindow() result of "0" means no
		// window is in front; only a window whose type evaluates to "1" counts as a mapper.
		mapperId = null;

		var winId = MiEval("FrontWindow()");
		if (StringType.StrCmp(winId, "0", false) != 0 &&
        (StringType.StrCmp(MiEval("windowinfo(FrontWindow(), 3)"), "1", false) == 0))
		{
			mapperId = winId;
			return true;
		}

		return false;
	}

	public override void BrowseTables(List<string> lstTables)
	{
    // One browse command per table, with the name inserted unquoted.
    foreach (string tName in lstTables)
      Mido("browse * from " + tName);
  }


	public bool ExportWorkspace(string fName, int windowId)
	{
		// Returns true whenever Do returns; the path passes through HandleQuotes, while the
		// overload below wraps it in literal quote characters.
		MI().Do($"Save MWS Window ({windowId}) DEFAULT {windowId} AS {HandleQuotes(fName)}");
		return true;
	}

	public void ExportWorkspace(string fName)
	{
		MI().Do($"Save Workspace As {'"'}{fName}{'"'}");
	}

	public string GetGlobalDisplayUnit()
	{
		return MI().Eval("SessionInfo(2)");
	}

	public string GetGlobalPaperUnit()
	{
		return MI().Eval("SessionInfo(4)");
	}

	public Exception GetLastException(string cmd, Exception ex)
	{
		return MiCommonGis.GetLastException(cmd, ex);
	}

	/// <summary>
	/// Thin wrappers over Common; the overloads with a flag choose whether a failure shows a
	/// message. Application and the nested classes use them for most MapBasic traffic.
	/// </summary>
	public bool Mido(string kom)
	{
		return MiCommonGis.MIdo(kom);
	}

	public bool Mido(string kom, bool showMsg)
	{
		return MiCommonGis.MIdo(kom, showMsg);
	}

	public string MiEval(string kom)
	{
		return MiCommonGis.MIeval(kom);
	}

	public string MiEval(string kom, bool showErrMsg)
	{
		return MiCommonGis.MIeval(kom, showErrMsg);
	}

	internal void CloseQueryTab()
	{
		MiCommonGis.CloseQueryTab();
	}

    /// <summary>
    /// The raw COM application. Callers that use MI().Do or MI().Eval directly go past Common's
    /// MIdo and MIeval wrappers.
    /// </summary>
    private global::MapInfo.MapInfoApplication MI()
    {
        return MiCommonGis.GetMI;
    }


	#endregion METHODS

	#region METHODS - IGisApplication /public ******************************

    public override bool Execute(string command, bool showErrMsg = true)
    {
      return this.MiCommonGis.Execute(command, showErrMsg);
    }

    public override string ExecuteScalar(string command, bool showErrMsg = true)
    {
        return this.MiCommonGis.ExecuteScalar(command, showErrMsg);
    }

    public override string HandleQuotes(string val)
    {
        return this.MiCommonGis.HandleQuotes(val);
    }

    public override string Name { get { return this.MiCommonGis.Name; } }

    public override string Version { get { return this.MiCommonGis.Version; } }

    public override string FullVersion { get { return this.MiCommonGis.FullVersion; } }

    public override IGis.GisType GisType { get { return IGis.GisType.MapInfo; } }
  #endregion #region METHODS - IGisApplication /public 

  #region METHODS - internal ******************************

    private Common MiCommonGis
    {
      get { return this._miCommonGis; }
    }

    public override void SetDistanceUnit (string unit) { this.MiCommonGis.SetDistanceUnit ("m"); }

    public void SetTableBounds(string tblName)
    { this.MiCommonGis.SetTableBounds(tblName); }

  #endregion #region METHODS - internal 


  #region *** TYPES **************************************************

	#region  *** INNER CLASS / WindowInfo ********************************

	/// <summary>
	/// Wraps one window, known by position or by id. Each property read queries MapInfo again,
	/// except Id and Num, which are cached once resolved.
	/// </summary>
	private class WindowInfo : BaseApplicationGis.BaseWindowInfo
	{
		private int _winNum;
		private string _winId;
    private Application _MiAppGis;

		/// <summary>
		/// No window given: _winId stays null and _winNum -1, so Id later falls back to the front
		/// or first mapper.
		/// </summary>
		public WindowInfo(Application gisApp)
		{
			_MiAppGis = gisApp;
			_winNum = -1;
		}

		public WindowInfo(int winNum, Application gisApp)
		{
			_winNum = winNum;
			_MiAppGis = gisApp;

			// Numbers below 100 are 0-based positions and the id is fetched at once with
			// WindowInfo(Num+1, 13); winNum 0 queries WindowInfo(1, 13). Larger numbers are used
			// as the window id itself, e.g. 1234 gives _winId "1234", and the position is left for
			// Num to resolve.
			if (winNum < 100)
			{
				var kom = string.Format("WindowInfo({0}, {1})",
				(Num + 1), 13);
				_winId = MiAppGis.MiEval(kom, false).ToString();
			}
			else
			{
				_winId = winNum.ToString();
				_winNum = -1;
			}
		}

		#region *** PROPS / square brackets ********************************
		#endregion PROPS

		#region *** PROPS / squiggly brackets ********************************

    public override int Width
		{
			get
			{

				var sKom = string.Format("WindowInfo({0}, {1})", Id, 4);
				// Conversion.Val reads the leading number of the text, so an empty or non-numeric
				// answer gives 0 instead of throwing; the result is rounded to an int.
				return (int)Math.Round(Conversion.Val(MiAppGis.MiEval(sKom, false)));
			}
		}

    public override int Height
		{
			get
			{
        var sKom = string.Format("WindowInfo({0}, {1})", Id, 5);
        return (int)Math.Round(Conversion.Val(MiAppGis.MiEval(sKom, false)));
			}
		}

    public override string Id
		{
			get
			{
				// Fallback for the parameterless constructor, resolved once. With no mapper open a
				// WarningException is thrown, and so does every member that builds a command from
				// Id.
				if (_winId == null)
					_winId = MiAppGis.GetMapperWindowId();

        if (_winId == null)
          throw new WarningException(CynoDor.Resources.Resources.WRN_0109);

				return _winId;
			}
		}
    public override string Name
		{
			get { return MiAppGis.MiEval(string.Format("WindowInfo({0}, {1})", Id, 1), false); }
			set
      {
        // An empty or null title sends the keyword default instead of a quoted string.
        MiAppGis.Mido(string.Format("Set Window {0} Title {1}", Id, (value.IsNotEmpty()) ? MiAppGis.HandleQuotes(value) : "default"));
      }
		}

    public override string Table { get { return MiAppGis.MiEval(string.Format("WindowInfo({0}, {1})", Id, 10), false); } }

    public override int Num
		{
			get
			{
        // The position is resolved from the id on first use and then cached.
        if(_winNum == -1)
          _winNum = MiAppGis.GetWinNum(Id);
        return _winNum;
			}
		}

    public override IGisApplication.IWindow.WindowTyp Typ
		{
			get
			{
      // Maps MapInfo's numeric window type to WindowTyp. Codes 27, 35, 1009 and 1010 all map to
      // Legend, and any code not listed throws NotImplementedException naming it, so a loop over
      // all windows, such as ProjektWindowId, stops with that exception on such a window.
      var val = MiAppGis.MiEval(string.Format("WindowInfo({0}, {1})", Id, 3), false).ConvertTo<int>(0);

        switch (val)
				{

					case 1:  // Mapper
						return IGisApplication.IWindow.WindowTyp.Map;

					case 2:  // Browser
						return IGisApplication.IWindow.WindowTyp.Browser;

					case 3:  // Layout
						return IGisApplication.IWindow.WindowTyp.Layout;

					case 4:  // Graph
						return IGisApplication.IWindow.WindowTyp.Graph;

					case 19: // Buttonpad
						return IGisApplication.IWindow.WindowTyp.ButtonPad;

				  case 25:  // ToolBar
						return IGisApplication.IWindow.WindowTyp.ToolBar;

					case 27:
						return IGisApplication.IWindow.WindowTyp.Legend;

					case 28: // ThreeDMap
						return IGisApplication.IWindow.WindowTyp.ThreeDMap;

					case 35:
						return IGisApplication.IWindow.WindowTyp.Legend;

					case 36:
						return IGisApplication.IWindow.WindowTyp.LayoutDesigner;

					case 1001: // Hilfe
						return IGisApplication.IWindow.WindowTyp.Help;

					case 1002: // MapBasic
						return IGisApplication.IWindow.WindowTyp.MapBasic;

					case 1003: // Message
						return IGisApplication.IWindow.WindowTyp.Message;

					case 1007: // Ruler
						return IGisApplication.IWindow.WindowTyp.Ruler;

					case 1008: // Info
						return IGisApplication.IWindow.WindowTyp.Info;

					case 1009: // Legend
						return IGisApplication.IWindow.WindowTyp.Legend;

					case 1010: // Statistic
						return IGisApplication.IWindow.WindowTyp.Legend;

					case 1011: // MapInfo
						return IGisApplication.IWindow.WindowTyp.MapInfo;

					default:
            throw new NotImplementedException(string.Format("WinTyp {0} nicht implementiert.", val.ToString().Highlight()));
				}
			}
		}

    public override bool ShowCloseButton
		{
			// ProjektWindowId uses a false value here to recognise the project window.
			get { return MiAppGis.MiEval(string.Format("WindowInfo({0}, {1})", Id, 16)).ToBool(); }

      set { MiAppGis.Mido(string.Format("Set Window {0} SysMenuClose {1}", Id, (!value) ? "Off" : "On"));}
		}

    #endregion PROPS

    #region *** PROPS / PRIVATE squiggly brackets ********************************

		private Application MiAppGis { get { return _MiAppGis; } }

    #endregion *** PROPS / PRIVATE squiggly brackets ********************************



    #region *** METHODS ************************************************

    public override void SaveAs(string fileName, int pWidth, int pHeight, IGisApplication.IWindow.PicType pTyp)
		{
			// The name of pTyp is written inside the quotes of Type(...). A size in points is
			// added only when both width and height are positive; otherwise no size clause is
			// sent.
			var sKom = $"Save Window {Id} As {'"'}{fileName}{'"'} Type({'"'}{pTyp}{'"'})";
			if (pWidth > 0 && pHeight > 0)
				sKom += $" Width {pWidth} pt Height {pHeight} pt";

			MiAppGis.MI().Do(sKom);
		}

		public override void Close()
		{
			MiAppGis.Mido($"Close Window {Id}");
		}

		public override void SetAsFrontWindow()
		{
			MiAppGis.Mido($"Set Window {Id} Front");
		}

		public override void SaveCloneWindow(string fileName)
		{
			// Finds out whether the window has its own title: setting "" applies the default
			// title, and if that equals the old title, the old one was the default, so winTitle
			// becomes "" and the restore below sets the default again.
			var winTitle = Name;
			Name = "";
			if (StringType.StrCmp(winTitle, Name, false) == 0)
				winTitle = "";
			// A marker title so this window's part of the saved workspace can be found; the real
			// title is set back right after saving.
			Name = "CynoDorCloneWindow";

			MiAppGis.Mido(string.Format("Save Workspace As {0}", MiAppGis.HandleQuotes(fileName)));

			Name = winTitle;
			var sb = new StringBuilder();

      // Reads the workspace in code page 1252. Each line starting with MAP FROM restarts the
      // buffer, so only text from the last such line before the marker is kept; the marker's title
      // line is replaced by one carrying the restored title and reading stops there. Example:
      // header, MAP FROM a, ..., MAP FROM b, ..., marker leaves MAP FROM b through the new title
      // line.
      using (var rd = new StreamReader(fileName, System.Text.Encoding.GetEncoding(1252)))
			{
				var line = rd.ReadLine();

        while (line != null)
        {

          if (line.Trim().StartsWithIC("MAP FROM "))
          {
            sb = new StringBuilder();
            sb.AppendLine(line);
          }
          else if (line.Trim().IsEqual(string.Format("Set Window FrontWindow() Title {0}", MiAppGis.HandleQuotes("CynoDorCloneWindow".ToUpper())), true))
					{
            sb.AppendLine(string.Format("Set Window FrontWindow() Title {0}", MiAppGis.HandleQuotes(Name)));
						break;
					}
					else
            sb.AppendLine(line);

          line = rd.ReadLine();
        }
      }


      // The workspace file is overwritten with that fragment in the same encoding.
      System.IO.File.WriteAllText(fileName, sb.ToString(), System.Text.Encoding.GetEncoding(1252));

		}

		#endregion METHODS

	}

	#endregion class WindowInfo

	#region  *** INNER CLASS / WindowsInfo "WindowsInfo" ********************************
	/// <summary>
	/// Gives the window count and a map-centre command; the two obsolete members always throw.
	/// </summary>
	private class WindowsInfo: BaseApplicationGis.BaseWindowsInfo
	{
      private Application _MIAppGis;

      private Application MIAppGis
      {
         get { return this._MIAppGis; }
      }
		
    public WindowsInfo(Application gisApp) { _MIAppGis = gisApp; }

		[Obsolete]
    public override int FrontMapWindowId
    {
      get
      {
        throw new NotImplementedException("FrontMapWindowID");
      }
    }

		[Obsolete]
    public override string FrontMapWindowName
    {
      get
      {
          throw new NotImplementedException("FrontMapWindowName");
      }
    }

    /// <summary>
    /// Conversions.ToInteger throws when the answer is not numeric.
    /// </summary>
    public override int Count { get { return Conversions.ToInteger(MIAppGis.MiEval("NumWindows()", false)); } }

    public override void SetMapCenter(string x, string y, int zoom, string unit)
    {
        // x and y are inserted exactly as given, so they must already be in MapBasic number
        // format; only the unit goes through HandleQuotes.
        MIAppGis.Mido(string.Format("Set Map Center({0}, {1}) Zoom {2} Units {3}", new object[]{x,y,zoom, MIAppGis.HandleQuotes(unit)}));
    }

	} 
  #endregion class WindowsInfo 
   
  #region  *** INNER CLASS / MapperInfo "MapperInfo" ********************************

	/// <summary>
	/// Wraps one map window, identified either by id (from Map(int)) or only by name (from
	/// Map(string)). Layers and GroupLayers wrappers are created on first use and kept; Layer and
	/// GroupLayer each keep one cached wrapper that is replaced when another layer is asked for.
	/// </summary>
	internal class MapperInfo: BaseApplicationGis.BaseMapperInfo
	{
    /// <summary>
    /// Internal so Application.Map(int) can compare it without going through Id, which throws when
    /// it is 0.
    /// </summary>
    internal readonly int _id;
    private string _name;
    /// <summary>
    /// Single-slot cache used by both Layer overloads.
    /// </summary>
    private LayerInfo _layer = null;
    private GroupLayerInfo _groupLayer = null;
    private LayersInfo _layers = null;
    private GroupLayersInfo _groupLayers = null;
    /// <summary>
    /// Holds only the last title set through this wrapper; it starts null and is never read from
    /// MapInfo.
    /// </summary>
    private string _title;
    /// <summary>
    /// Marks that _enhanced holds a value read from MapInfo.
    /// </summary>
    private bool _enhancedSet;
    private bool _enhanced;
    private Application _MiApplicationGis;

    public MapperInfo(Application gisApp, string name)
    {
        MiApplicationGis = gisApp;
        _name = name;
    }
    public MapperInfo(Application gisApp, int id)
    {
     MiApplicationGis = gisApp;
     _id = id;
    }

    #region *** PROPS / square brackets ********************************
    #endregion PROPS

    #region *** PROPS / squiggly brackets ********************************

    private Application MiApplicationGis
    {
        get { return this._MiApplicationGis; }
        set { this._MiApplicationGis = value;}
    }

    /// <summary>
    /// Die aktuelle Einheit des Mapperfensters.
    /// </summary>
    public override string DistanceUnitShortName { get { return MiApplicationGis.MiEval(string.Format("MapperInfo({0}, {1})", Id, 12)); } }

		public override string Name
		{
			get
			{
				// Reads the same window attribute that WindowInfo.Name reads, once; later renames
				// are not seen by this wrapper.
				if (_name == null)
					_name = MiApplicationGis.MiEval(string.Format("WindowInfo({0}, {1})", Id, 1));
				return _name;
			}
		}

    public override string Title
		{
			get { return _title; }
			set
      {
				// The command is sent only when the value differs from the last one set here; an
				// empty value sends the keyword default.
				if (StringType.StrCmp(_title, value, false) != 0)
				{
					_title = value;
					MiApplicationGis.Mido(string.Format("Set Window {0} Title {1}", Id, (value.IsNotEmpty()) ? MiApplicationGis.HandleQuotes(value) : "default"));
				}
			}
		}

    public override int Id 
		{
			get
      {
        if (_id == 0)
          throw new NotImplementedException("ID");

        return _id;
      }

    }

    public override bool HasHotLinks
		{
			get
			{
				// Each Layer(i) call replaces the mapper's cached layer, and Layers.Count is
				// queried again on every iteration. True as soon as one layer has a non-empty
				// hotlink expression.
				for (var i = 0; i < Layers.Count; i++)
				{
					if (StringType.StrCmp(Layer(i).HotLink.Expression, "", false) != 0)
						return true;
				}
				return false;
			}
		}

    public override IGisApplication.IMapper.ILayers Layers
		{
			get
			{
				if(_layers.IsNull())
					_layers = new LayersInfo(MiApplicationGis, this);

				return _layers;
			}
		}

		public override IGisApplication.IMapper.IGroupLayers GroupLayers
		{
			get
			{
				if(_groupLayers.IsNull())
          _groupLayers = new GroupLayersInfo(MiApplicationGis, this); 
        
        return _groupLayers;
			}
		}

    public override string CosmeticLayerName
		{
			get
			{
				// A fresh wrapper with index -1 queries LayerInfo with position 0 and leaves the
				// layer cache untouched.
				LayerInfo lInfo = new LayerInfo(MiApplicationGis, this, -1);
				return lInfo.Name;
			}
		}

    public override double Zoom
		{
			get	{return double.Parse(MiApplicationGis.MiEval(string.Format("MapperInfo({0}, {1})", Id, 1)), Globals.CultureInfoEn);}
			set { throw new NotImplementedException("Set_Zoom"); }
		}

		public override bool Enhanced
		{
			get
			{
				// The first read caches the value. The setter compares through the getter first,
				// so a redundant set sends nothing, and after a change the cache follows the new
				// value.
				if (!_enhancedSet)
				{
					_enhanced = MiApplicationGis.MI().Eval(string.Format("WindowInfo({0}, {1})", Id, 45)).ToBool();
					_enhancedSet = true;
				}
				return _enhanced;
			}
			set
      {
				if (Enhanced != value)
				{
					_enhanced = value;
					MiApplicationGis.MI().Do(string.Format("Set Window {0} Enhanced {1}", Id, (!value) ? "Off" : "On"));
				}
			}
		}

		public override bool Redraw
		{
			set
      {
        // Write-only; every assignment sends the command, even when the state is unchanged.
        MiApplicationGis.MI().Do(string.Format("Set Map Window {0} Redraw {1}", Id, (!value) ? "Off" : "On"));
      }
		}

		public override int EditableLayerIndex
		{
			get
			{
				return MiApplicationGis.MiEval(string.Format("MapperInfo({0}, {1})", Id, 10)).ConvertTo<int>(0);
			}
		}

		public override int CoordSysEpsgCode
		{
			get
			{
				// The coordinate system text is converted to an EPSG code inside MapBasic; -1 is
				// the default handed to ConvertTo.
				return MiApplicationGis.MiEval(string.Format("CoordSysStringToEPSG(MapperInfo({0}, {1}))", Id, 17)).ConvertTo<int>(-1);
			}
		}

    public override double Scale { get { return MiApplicationGis.MiEval(string.Format("MapperInfo({0}, {1})", Id, 2)).ConvertTo<double>(0, Globals.CultureInfoEn); } }

    public double MinX { get { return double.Parse(MiApplicationGis.MiEval(string.Format("MapperInfo({0}, {1})", Id, 5)), Globals.CultureInfoEn); } }

    public double MinY { get { return double.Parse(MiApplicationGis.MiEval(string.Format("MapperInfo({0}, {1})", Id, 6)), Globals.CultureInfoEn); } }

    public double MaxX { get { return double.Parse(MiApplicationGis.MiEval(string.Format("MapperInfo({0}, {1})", Id, 7)), Globals.CultureInfoEn); } }

    public double MaxY { get { return double.Parse(MiApplicationGis.MiEval(string.Format("MapperInfo({0}, {1})", Id, 8)), Globals.CultureInfoEn); } }

    /// <summary>
    /// Built fresh on each read from four separate queries; Center likewise uses two.
    /// </summary>
    public Rectangle Bounds { get { var rc = new Rectangle(); rc.X1 = MinX; rc.Y1 = MinY; rc.X2 = MaxX; rc.Y2 = MaxY; return rc; } }

    public double CenterX { get { return double.Parse(MiApplicationGis.MiEval(string.Format("MapperInfo({0}, {1})", Id, 3)), Globals.CultureInfoEn); } }

    public double CenterY { get { return double.Parse(MiApplicationGis.MiEval(string.Format("MapperInfo({0}, {1})", Id, 4)), Globals.CultureInfoEn); } }

    public Point Center { get { var pt = new Point(); pt.X = CenterX; pt.Y = CenterY; return pt; } }

    #endregion PROPS

    #region *** METHODS ************************************************

    public override IGisApplication.IMapper.ILayer Layer(string pName)
		{
			// Comparing by name on a layer cached by index makes it read its name from MapInfo.
			// Asking for a different layer discards the previous wrapper with its cached name and
			// bounds.
			if (_layer.IsNull() || StringType.StrCmp(_layer.Name, pName, false) != 0)
				_layer = new LayerInfo(MiApplicationGis, this, pName);

			return _layer;
		}

    public override IGisApplication.IMapper.ILayer Layer(int index)
		{
			// Comparing Index on a layer cached by name makes it search its position first.
			if (_layer.IsNull() || _layer.Index != index)
				_layer = new LayerInfo(MiApplicationGis, this, index);

			return _layer;
		}

    public override IGisApplication.IMapper.IGroupLayer GroupLayer(string pName)
		{
			// A group layer created by name searches its index at construction, so this lookup
			// costs one query per group layer.
			if (_groupLayer.IsNull() || StringType.StrCmp(_groupLayer.Name, pName, false) != 0)
				_groupLayer = new GroupLayerInfo(MiApplicationGis, this, pName);
			return _groupLayer;
		}

    public override IGisApplication.IMapper.IGroupLayer GroupLayer(int index)
		{
			if (_groupLayer.IsNull() || _groupLayer.Index != index)
				_groupLayer = new GroupLayerInfo(MiApplicationGis, this, index);

			return _groupLayer;
    }

    public override void RemoveHiddenLayers()
    {
      var layerList = "";

      // Collects the names of thematic layers whose display is Off into a comma-separated,
      // unquoted list such as "A,B" and removes them with one command; nothing is sent when none
      // match.
      for (var i = 0; i < Layers.Count; i++)
        if ((Layer(i).Typ == IGisApplication.IMapper.ILayer.LayerTyp.Thematic) && (Layer(i).Display == IGisApplication.IMapper.ILayer.DisplayTyp.Off))
          if (StringType.StrCmp(layerList, "", false) == 0)
            layerList = Layer(i).Name;
          else
            layerList += "," + Layer(i).Name;

			if (StringType.StrCmp(layerList, "", false) != 0)
				MiApplicationGis.MI().Do(string.Format("Remove Map Window {0} Layer {1}", Id, layerList));
	}


	public override void AddLayers(List<string> layerNameList)
	{
		string kom;
    // Each name is wrapped in double quotes and followed by a comma, and the last comma is
    // trimmed. An empty list leaves the prefix without a comma, so nothing is executed. Example:
    // ["A","B"] on window 3 gives Add Map Window 3 Layer "A","B".
    if (Id == 0)
      kom = "Add Map Layer ";
    else
      kom = "Add Map Window " + Conversions.ToString(Id) + " Layer ";

    foreach (string lyrName in layerNameList)
			kom += "\"" + lyrName + "\"" + ",";
    if (kom.EndsWith(","))
    {
      kom = kom.TrimEnd(",".ToCharArray());
      MiApplicationGis.Execute(kom, true);
    }
	}

	public override void AddLayer(string layerName, int newIndex)
	{
		string kom;
    if (Id == 0)
      kom = "Add Map Layer ";
    else
      kom = "Add Map Window " + Conversions.ToString(Id) + " Layer ";

    kom += "\"" + layerName + "\"";
		MiApplicationGis.Execute(kom, true);

    // The added layer is taken to sit at position 0 and is moved to newIndex through the Index
    // setter, which sends Set Map Order only when the positions differ; newIndex 0 sends nothing.
    var layer = new LayerInfo(this.MiApplicationGis, this, 0);
    layer.Index = newIndex;
	}

    //parameter "mapBasicString" wird unveraendert in LayerName geschrieben
    //der Einsatz von "mapBasicString" muss vorher in Basic getestet werden 
    public override void AddLayer(string layerName, int newIndex, string mapBasicString)
	{
		string kom, kom2;
    if (!(this.Id == 0))
    {
      kom = "Add Map Window " + Conversions.ToString(Id) + " Layer ";
      kom2 = "Set Map Window " + Conversions.ToString(Id) + " Layer ";
    }
    else
    {
      kom = "Add Map Layer ";
      kom2 = "Set Map Layer ";
    }

    kom += "\"" + layerName + "\" ";
		// A non-empty mapBasicString is appended as a second statement, Set Map ... Layer "name"
		// followed by the string, in the same command, so its options apply right after the add.
		if (!string.IsNullOrEmpty(mapBasicString)) {
    kom += $"{kom2}\"{layerName}\" {mapBasicString}";
		}

		MiApplicationGis.Execute(kom, true);

    var layer = new LayerInfo(this.MiApplicationGis, this, 0);
    layer.Index = newIndex;
	}

	public override void RemoveLayers(string layerName)
	{
		string kom;
    if (this.Id == 0)
      kom = "Remove Map Layer ";
    else
      kom = string.Format("Remove Map Window {0} Layer ", Id);

    kom += MiApplicationGis.HandleQuotes(layerName);
		MiApplicationGis.Execute(kom, true);
	}

	public override void RemoveLayers(int layerId)
	{
		string kom;
    if (this.Id == 0)
      kom = "Remove Map Layer ";
    else
      kom = string.Format("Remove Map Window {0} Layer ", Id);

    // The 0-based index is turned into the 1-based MapBasic layer number: layerId 0 removes layer
    // 1.
    kom += Conversions.ToString(layerId + 1);
		MiApplicationGis.Execute(kom, true);
  }

	public override void RemoveLayers(List<string> layerNameList)
	{
		// A null or empty list sends nothing; names go through HandleQuotes and are
		// comma-separated in one command.
		if (!layerNameList.IsNull() && layerNameList.Count >0)
		{
			string kom;
      if (Id == 0)
        kom = "Remove Map Layer ";
      else
        kom = string.Format("Remove Map Window {0} Layer ", Id);

      foreach (string lyrName in layerNameList)
				kom = kom + MiApplicationGis.HandleQuotes(lyrName) + ",";

			if (kom.EndsWith(","))
			{
				kom = kom.TrimEnd(",".ToCharArray());
				MiApplicationGis.Execute(kom, true);
			}
		}
	}

    public override void ZoomAll()
    {
      MiApplicationGis.Execute(string.Format("Set Map Window {0} Zoom Entire", Id), true);
    }

    public override void NextView()
    {
    }

    public override void BackView()
    {
    }

		public override bool HasVisibleObjects()
		{
			// True when any corner of a layer's extent lies strictly inside the current view.
			// Example: view 0..100 by 0..100 and layer 50..200 by 50..200: corner (50,50) is
			// inside, so true; a layer exactly 0..100 touches the edges only and does not count.
			// An exception while reading a layer's bounds is swallowed and that layer skipped.
			for (var i = 0; i < Layers.Count; i++)
			{
				var lyr = Layer(i);
				try
				{
					if ((lyr.Bounds.X1 > Bounds.X1) && (lyr.Bounds.X1 < Bounds.X2) && (lyr.Bounds.Y1 > Bounds.Y1) && (lyr.Bounds.Y1 < Bounds.Y2))
						return true;
					if ((lyr.Bounds.X2 > Bounds.X1) && (lyr.Bounds.X2 < Bounds.X2) && (lyr.Bounds.Y1 > Bounds.Y1) && (lyr.Bounds.Y1 < Bounds.Y2))
						return true;
					if ((lyr.Bounds.X2 > Bounds.X1) && (lyr.Bounds.X2 < Bounds.X2) && (lyr.Bounds.Y2 > Bounds.Y1) && (lyr.Bounds.Y2 < Bounds.Y2))
						return true;
					if ((lyr.Bounds.X1 > Bounds.X1) && (lyr.Bounds.X1 < Bounds.X2) && (lyr.Bounds.Y2 > Bounds.Y1) && (lyr.Bounds.Y2 < Bounds.Y2))
						return true;
				}
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            ProjectData.ClearProjectError();
        }
			}
			return false;
		}

    #endregion METHODS

		#region  *** INNER CLASSES **************************************

		#region  *** INNER CLASS / LayerInfo ********************************

		/// <summary>
		/// Wraps one layer of a mapper by 0-based index or by name; every MapBasic call uses
		/// MiIndex, the 1-based position. Name and Bounds are cached once read, the other
		/// properties query MapInfo each time.
		/// </summary>
		private class LayerInfo: BaseApplicationGis.BaseMapperInfo.BaseLayerInfo
		{
			#region *** FIELDS *************************************************

			private HotLinkInfo _hotLinkInfo;
			private string _name;
			/// <summary>
			/// -2 means the index has not yet been resolved from the name; -1 is used by
			/// CosmeticLayerName and gives MiIndex 0.
			/// </summary>
			private int _index;
			private Rectangle _bounds;
      private Application _MiAppGis;
      private IGisApplication.IMapper _MapperInfo;

			#endregion FIELDS

      public LayerInfo(Application gisApp, IGisApplication.IMapper mapperInfo)
			{
				_MiAppGis = gisApp;
				_MapperInfo = mapperInfo;
			}
			public LayerInfo(Application gisApp, IGisApplication.IMapper mapperInfo, int layerIndex)
			{
				_MiAppGis = gisApp;
				_MapperInfo = mapperInfo;

				_index = layerIndex;
				_name = null;
			}
			public LayerInfo(Application gisApp, IGisApplication.IMapper mapperInfo, string layerName)
			{
				_MiAppGis = gisApp;
				_MapperInfo = mapperInfo;

				_name = layerName;
				_index = -2;
			}

			#region *** PROPS / square brackets ********************************
			#endregion PROPS

			#region *** PROPS / squiggly brackets ********************************

			#region *** PROPS / PRIVATE squiggly brackets ********************************

			private Application MiAppGis { get { return _MiAppGis; } }

			private IGisApplication.IMapper MapperInfo { get { return _MapperInfo; } }

			#endregion *** PROPS / PRIVATE squiggly brackets ********************************


			public override IGisApplication.IMapper Map { get { return MapperInfo; } }

			public override int Index
			{
				get
				{
					// Linear search over the 1-based layer positions comparing names; the match is
					// stored 0-based. When no layer matches, -2 stays, so MiIndex becomes -1.
					if (_index == -2)
					{
						var nLayers = Map.Layers.Count;

						for (var i = 1; i <= nLayers; i++)
						{
							if (StringType.StrCmp(MiAppGis.MiEval(string.Format("LayerInfo({0}, {1}, {2})", Map.Id, i, 1)), Name, false) == 0)
							{
								_index = (i - 1);
								break;
							}
						}
					}
					return _index;
				}
				set
        {
          // Sends the layer numbers in their new order, only up to the larger of the old and new
          // positions, writing both numbers at the target slot with the larger first. Trace: index
          // 4 to 1 gives iOld 5, iNew 2 and Set Map Order 1,5,2,3,4; index 1 to 3 gives iOld 2,
          // iNew 4 and Set Map Order 1,3,4,2.
          if (Index != value)
					{
            // Verschieben der [Layer] von z.B. von index 4 nach 1 ergibt folgende Map-Basic Command: Set Map Order 2,5,1,2,3,4
						var iOld = MiIndex;
						var iNew = (value + 1);

            int iFrom, iTo;

            if (iOld > iNew) { iFrom = iNew; iTo = iOld; } else { iFrom = iOld; iTo = iNew; }
						string  command = "Set Map Order ";

            var maxIndex = System.Math.Max(iNew, iOld);

            for (var i = 1; i <= maxIndex; i++) //Unnoetig alle Indizes zu removen
						{
							//Index das neue Index --> umbenennen

              if (i == iNew) { command += Conversions.ToString(iTo) + "," + Conversions.ToString(iFrom) + ","; }  
              else if (i != iOld) { command += Conversions.ToString(i) + ","; }

						}

            command = command.Trim();

            if (command.EndsWith(","))
              command = command.Substring(0, command.Length - 1);

						MiAppGis.Mido(command);
					}
				}
			}

			/// <summary>
			/// The 1-based position MapBasic expects; reading it may trigger the name search in
			/// Index.
			/// </summary>
			private int MiIndex {
				get { return Index + 1;}
			}

			public override string Name
			{
				get
				{
          // Read once from position MiIndex and then kept, so it reflects the layer at that
          // position when first read.
          if (_name == null)
	          _name = GetLayerInfoEval(1);
				  return _name;
        }
			}

			public override string Alias
			{
				get { return Name; }
			}

			public override bool Selectable
			{
				get { return GetLayerInfoEvalBool(3); }
        set { SetMapLayerOnOff("Selectable", value); }
			}

			public override IGisApplication.IMapper.ILayer.DisplayTyp Display
			{
				get
				{
          int val = GetLayerInfoEval(9).ConvertTo<int>(0);

          // Codes outside 0 to 3 count as Off, so Visible reports such a layer as hidden.
          switch(val)
					{
						case 0:
						  return IGisApplication.IMapper.ILayer.DisplayTyp.Off;
						case 1:
						  return IGisApplication.IMapper.ILayer.DisplayTyp.Graphic;
						case 2:
						  return IGisApplication.IMapper.ILayer.DisplayTyp.Global;
						case 3:
						  return IGisApplication.IMapper.ILayer.DisplayTyp.Value;
						default:
						  return IGisApplication.IMapper.ILayer.DisplayTyp.Off;
					}
				}
			}

			public override bool ShowLineDirection
			{
        get { return GetLayerInfoEvalBool(21); }
        set { SetMapLayerOnOff("Arrows", value); }
			}

			public override IGisApplication.IMapper.ILayer.LayerTyp Typ
			{
				get
				{
          int val = GetLayerInfoEval(24).ConvertTo<int>(0);

          // Codes outside 0 to 6 are treated as Normal.
          switch(val)
					{
						case 0:
						  return IGisApplication.IMapper.ILayer.LayerTyp.Normal;
						case 1:
						  return IGisApplication.IMapper.ILayer.LayerTyp.Cosmetic;
						case 2:
						  return IGisApplication.IMapper.ILayer.LayerTyp.Image;
						case 3:
						  return IGisApplication.IMapper.ILayer.LayerTyp.Thematic;
						case 4:
						  return IGisApplication.IMapper.ILayer.LayerTyp.Grid;
						case 5:
						  return IGisApplication.IMapper.ILayer.LayerTyp.WMS;
						case 6:
					    return IGisApplication.IMapper.ILayer.LayerTyp.TILESERVER;
					  default:
					    return IGisApplication.IMapper.ILayer.LayerTyp.Normal;
					}
				}
			}

			public override bool BackgroundTransparent
			{
				get
				{
					bool retBool;
					// True only when the overriding brush text splits into exactly two
					// comma-separated parts.
					if (OverLoadBrush.Split(new char[] { ',' }).Length == 2)
						retBool = true;
					else
						retBool = false;
					return retBool;
				}
			}

			public override string Path
			{
				get { return GetLayerInfoEval(8); }
			}

			public override IGisApplication.IMapper.ILayer.HotLinkInfo HotLink
			{
				get
				{
					if (_hotLinkInfo.IsNull())
						_hotLinkInfo = new HotLinkInfo(this);

					return _hotLinkInfo;
				}
			}


			/// <summary>
			/// Gibt an ob das Layer unter den aktuellen Zoom angezeigt werden kann.
			/// </summary>
			public override bool Enabled
			{
				get
				{
					// Visible, and either no display range is set or the map zoom lies strictly
					// inside it. Example: range 0 to 5000 at zoom 3000 gives true; at zoom 5000 it
					// gives false.
					if (Visible)
					{
						if (!DisplayWithinRange)
							return true;

						if ((DisplayZoomMin < Map.Zoom) && (Map.Zoom < DisplayZoomMax))
							return true;
					}

          return false;
				}
        set
        {
        }
			}

			public override bool Visible
			{
						get	{ return Display != IGisApplication.IMapper.ILayer.DisplayTyp.Off; }
						// Setting true always uses Display Graphic, which replaces a Global or
						// Value display.
						set	{ SetMapLayer("Display", (!value) ? "Off" : "Graphic"); }
			}

			public override bool Editable
			{
				get	{ return GetLayerInfoEvalBool(2); }
				set	{ SetMapLayerOnOff("Editable", value); }
			}

			public override bool ShowCentroids
			{
				get	{ return GetLayerInfoEvalBool(23); }
				set	{ SetMapLayerOnOff("Centroids", value); }
			}

			public override bool ShowNodes
			{
				get	{ return GetLayerInfoEvalBool(22); }
				set	{ SetMapLayerOnOff("Nodes", value); }
			}

			public override bool DisplayWithinRange
			{
				get	{ return GetLayerInfoEvalBool(4); }
				// Each of the three setters reads the other two current values and rewrites the
				// whole range in one command.
				set	{ SetDisplayRange(DisplayZoomMin, DisplayZoomMax, value); }
			}

			public override double DisplayZoomMax
			{
				get { return double.Parse(GetLayerInfoEval(6), Globals.CultureInfoEn); }
				set	{ SetDisplayRange(DisplayZoomMin, value, DisplayWithinRange); }
			}

			public override double DisplayZoomMin
			{
				get	{ return double.Parse(GetLayerInfoEval(5), Globals.CultureInfoEn); }
				set	{ SetDisplayRange(value, DisplayZoomMax, DisplayWithinRange); }
			}

      private void SetDisplayRange(double zoomMin, double zoommax, bool enable)
      {
        // Numbers are written with the invariant culture and the unit is the mapper's current
        // DistanceUnitShortName, so the range is in that unit. Example: min 0, max 5000.5 gives
        // Zoom ( 0,5000.5) followed by the quoted unit and ON or OFF.
        var sKom = "Set Map Window " + Conversions.ToString(Map.Id) + " Layer " + Conversions.ToString(MiIndex) +
                             " Zoom ( " + zoomMin.ToString("G", CultureInfo.InvariantCulture) + "," +
                            zoommax.ToString("G", CultureInfo.InvariantCulture) + ") Units " +
                            MiAppGis.HandleQuotes(Map.DistanceUnitShortName) + " " + ((!enable) ? "OFF" : "ON");

        MiAppGis.Mido(sKom);

      }

			public override int Transparency
			{
				get { return int.Parse(GetLayerInfoEval(40)); }
				// The translucency change is wrapped in redraw off and on within the same command.
				set { MiAppGis.Mido(string.Format("Set Map ReDraw off Set Map window {0} Layer {1} Translucency {2} Set Map ReDraw on", Map.Id, MiIndex, value)); }
			}

			public override Rectangle Bounds
			{
				get
				{
          // Computed once per wrapper. The SET command leaves the session coordinate system at the
          // table's, and the values are read through TableInfo by the layer name, so they need a
          // table with that name.
          if (_bounds.IsNull())
          {
            // Die Koordinaten mussen in layereigenen Koordinatensystem ermittelt werden!
            // Einstellen der im layereigenen Koordinatensystems!
    			  MiAppGis.Mido(string.Format("SET {0}", CoordSys));
            // sodann die Bounds ermitteln
					  _bounds = new Rectangle();
            _bounds.X1 = double.Parse(MiAppGis.MiEval(string.Format("TableInfo({0}, {1})", Name, 20), false), Globals.CultureInfoEn);
			      _bounds.Y1 = double.Parse(MiAppGis.MiEval(string.Format("TableInfo({0}, {1})", Name, 21), false), Globals.CultureInfoEn);
			      _bounds.X2 = double.Parse(MiAppGis.MiEval(string.Format("TableInfo({0}, {1})", Name, 22), false), Globals.CultureInfoEn);
			      _bounds.Y2 = double.Parse(MiAppGis.MiEval(string.Format("TableInfo({0}, {1})", Name, 23), false), Globals.CultureInfoEn);
          }

					return _bounds;
				}
			}

      private string CoordSys { get { return MiAppGis.MiEval(string.Format("TableInfo({0}, {1})", Name, 29)); } }

			public override bool Labeled
			{
				get	{ return GetLayerInfoEvalBool(28); }
				set	{ SetMapLayerOnOff("Label Auto", value); }
			}

			public override string LabelExpression
			{
				get { return GetLayerInfoEval(15); }
				// Addresses the layer by name rather than position and inserts the expression
				// exactly as given.
				set { MiAppGis.Mido($"Set Map Window {Map.Id} Layer {Name} Label With {value}"); }
      }


			public override bool ReadOnly
			{
				get
				{
					// Normal layers ask their table; image, thematic and grid layers count as
					// read-only, cosmetic and other types as writable.
					switch (Typ)
					{
						case IGisApplication.IMapper.ILayer.LayerTyp.Normal:
						  return MiAppGis.MI().Eval(string.Format("TableInfo({0}, {1})", Name, 6)).ToBool();
						case IGisApplication.IMapper.ILayer.LayerTyp.Cosmetic:
						  return false;
						case IGisApplication.IMapper.ILayer.LayerTyp.Image:
						case IGisApplication.IMapper.ILayer.LayerTyp.Thematic:
						case IGisApplication.IMapper.ILayer.LayerTyp.Grid:
						  return true;
						default:
						  return false;
					}
				}
			}

			public override int GroupLayerId { get { return int.Parse(GetLayerInfoEval(43)); } }

			public override string Style
			{
				get
				{
					// Layer types other than Normal, Image and WMS get an empty string. The
					// session distance unit is set to metres before the zoom range is read,
					// matching the Units "m" written into the clause.
					if (Typ != IGisApplication.IMapper.ILayer.LayerTyp.Normal && Typ != IGisApplication.IMapper.ILayer.LayerTyp.Image && Typ != IGisApplication.IMapper.ILayer.LayerTyp.WMS)
						return "";

					MiAppGis.Mido("Set Distance Units " + MiAppGis.HandleQuotes("m"));

					// Example start: Zoom (0.00,5000.00) Units "m" on Display Graphic, followed by
					// type-specific parts.
					var kom = "Zoom (" + ConvertDblToString(DisplayZoomMin) + "," + ConvertDblToString(DisplayZoomMax) + ") Units " + MiAppGis.HandleQuotes("m");
					if (DisplayWithinRange)
						kom += " on ";
					else
						kom += " off ";

					switch (Display)
					{
						case IGisApplication.IMapper.ILayer.DisplayTyp.Off:
							kom += "Display Off ";
							break;
						case IGisApplication.IMapper.ILayer.DisplayTyp.Graphic:
							kom += "Display Graphic ";
							break;
						case IGisApplication.IMapper.ILayer.DisplayTyp.Global:
							kom += "Display Global ";
							break;
						case IGisApplication.IMapper.ILayer.DisplayTyp.Value:
							// A Value display adds no Display keyword.
							break;
					}						

					// Image layers get only Alpha; WMS layers get the non-image part without
					// labels; Normal layers get both the non-image part and the label part.
					if (Typ == IGisApplication.IMapper.ILayer.LayerTyp.Image)
						kom += " Alpha " + LayerAlpha;
					else
					{
						AddParameterForNotImageLayer(ref kom);
						if (Typ == IGisApplication.IMapper.ILayer.LayerTyp.Normal)
							AddParameterForNormalLayer(ref kom);
					}
					return kom;
				}
			}


			#region Printer-Attributes

			private int LayerAlpha { get { return GetLayerInfoEval(39).ConvertToInt(0); } }

			#endregion Printer-Attributes

			#region Design-Attributes

			private string OverLoadLine { get { return GetLayerInfoEval(10); } }

			private string OverLoadPen { get { return GetLayerInfoEval(11); } }

			private string OverLoadBrush { get { return GetLayerInfoEval(12); } }

			private string OverLoadSymbol { get { return GetLayerInfoEval(13); } }

			private string OverLoadFont { get { return GetLayerInfoEval(14); } }

			#endregion Design-Attributes

			#region Label-Attributes

			/// <summary>
			/// The checked byte cast throws OverflowException for any value outside 0 to 255, as do
			/// the casts for LableLinePosition and LabelOrientation.
			/// </summary>
			private LableLineTypes LableLineType { get { return (LableLineTypes)checked((byte)(GetLayerInfoEval(16).ConvertToInt(-1))); } }

			private LableLinePositions LableLinePosition { get { return (LableLinePositions)checked((byte)(GetLayerInfoEval(20).ConvertToInt(-1))); } }

			private bool LableLineParallel { get { return GetLayerInfoEvalBool(19); } }

			private bool LableLineOverlap { get { return GetLayerInfoEvalBool(29); } }

			private bool LableLineDupplicates { get { return GetLayerInfoEvalBool(30); } }

			private byte Offset { get { return byte.Parse(GetLayerInfoEval(31)); } }

			private LabelVisibility LableVisibility { get { return (LabelVisibility)byte.Parse(GetLayerInfoEval(25)); } }

			private double LableZoomMin { get { return double.Parse(GetLayerInfoEval(26)); } }

			private double LableZoomMax { get { return double.Parse(GetLayerInfoEval(27)); } }

			private int MaxLable { get { return int.Parse(GetLayerInfoEval(32)); } }

			private LabelOrientations LabelOrientation { get { return (LabelOrientations)checked((byte)(int.Parse(GetLayerInfoEval(38)))); } }

			private int LabelAlpha { get { return int.Parse(GetLayerInfoEval(41)); } }

			#endregion Label-Attributes

			#endregion PROPS

			#region *** METHODS ************************************************

			private string ConvertDblToString(double value)
			{
				// Always two decimals with Globals.CultureInfoEn, e.g. 1500 gives "1500.00".
				return value.ToString("F", Globals.CultureInfoEn);
			}

			private void AddParameterForNotImageLayer(ref string kom)
			{
				if (Selectable)
					kom += "Selectable on ";
				else
					kom += "Selectable off ";

				if (Editable)
					kom += "Editable on ";
				else
					kom += "Editable off ";

				var sKom = OverLoadLine;

				// Drops the first four characters of the line text; a 10-character text
				// contributes its last 6 characters after Global Line.
				kom += "Global Line " + Strings.Right(sKom, sKom.Length - 4);

				kom += " Global " + OverLoadPen;

				sKom = OverLoadBrush.Trim();

				// A brush that doesn't start with "Brush (1," or "Brush (2," and ends with ",
				// 16777215)" loses that last argument: "Brush (3, 5, 16777215)" becomes "Brush (3,
				// 5)".
				if (StringType.StrCmp(Strings.Left(sKom, 9), "Brush (1,", false) != 0
						&& StringType.StrCmp(Strings.Left(sKom, 9), "Brush (2,", false) != 0
						&& StringType.StrCmp(Strings.Right(sKom, 11), ", 16777215)", false) == 0)

					sKom = Strings.Left(sKom, sKom.Length - 11) + ")";

				kom += " Global " + sKom;

				kom += " Global " + OverLoadSymbol;

				kom += " Global " + OverLoadFont;

				if (ShowLineDirection)
					kom += " Arrows on";
				else
					kom += " Arrows off";

				if (ShowNodes)
					kom += " Nodes on";
				else
					kom += " Nodes off";

				if (ShowCentroids)
					kom += " Centroids on";
				else
					kom += " Centroids off";
			}

			private void AddParameterForNormalLayer(ref string kom)
			{
				// Builds the label part; an enum value not listed in a switch adds nothing for
				// that setting.
				kom += " Label";

				switch (LableLineType)
				{
					case LableLineTypes.None:
						kom += " Position Line None";
						break;
					case LableLineTypes.Simple:
						kom += " Position Line Simple";
						break;
					case LableLineTypes.Arrow:
						kom += " Position Line Arrow";
						break;
				}
				switch (LableLinePosition)
				{
					case LableLinePositions.Center:
						kom += " Position Center";
						break;
					case LableLinePositions.AboveLeft:
						kom += " Position Above Left";
						break;
					case LableLinePositions.Above:
						kom += " Position Above";
						break;
					case LableLinePositions.AboveRight:
						kom += " Position Above Right";
						break;
					case LableLinePositions.Left:
						kom += " Position Left";
						break;
					case LableLinePositions.Right:
						kom += " Position Right";
						break;
					case LableLinePositions.BelowLeft:
						kom += " Position Below Left";
						break;
					case LableLinePositions.Below:
						kom += " Position Below";
						break;
					case LableLinePositions.BelowRight:
						kom += " Position Below Right";
						break;
				}

				if (LableLineParallel)
					kom += " Parallel on ";
				else
					kom += " Parallel off ";

        if (Labeled)
					kom += " Auto on ";
				else
					kom += " Auto off ";
        
        kom += "Visibility ";
        switch (LableVisibility)
				{
					case LabelVisibility.VisibilityOff:
						kom += " Off ";
						break;
					case LabelVisibility.VisibilityZoom:
						kom += " ZOOM (" + ConvertDblToString(LableZoomMin) + "," + ConvertDblToString(LableZoomMax)
                    +")";
						break;
					case LabelVisibility.VisibilityOn:
						kom += " On ";
						break;
				}


        // int.MaxValue writes MAX with no number after it.
        var max = this.MaxLable;
				kom += " MAX ";
				if (max != int.MaxValue)
					kom += Conversions.ToString (max);

				// Only a curved orientation adds Follow Path; horizontal and parallel add nothing.
				if (LabelOrientation == LabelOrientations.Curved)
					kom += " Follow Path ";

				kom += " LabelAlpha " + LabelAlpha.ToString() + " Alpha " + LayerAlpha.ToString();
			}

			public override void Remove()
			{
				// Passes the 0-based index; RemoveLayers(int) adds one.
				Map.RemoveLayers(Index);
			}

			public override void ZoomEntire()
			{
        MiAppGis.Mido($"Set Map ReDraw off Set Map window {Map.Id} Zoom Entire Layer {MiIndex} Set Map ReDraw on");
			}

      private string GetLayerInfoKom(int attribute)
			{
				// Example: map 3, index 0, attribute 1 gives "LayerInfo(3, 1, 1)".
				return $"LayerInfo({Map.Id}, {MiIndex}, {attribute})";
			}

			private string GetLayerInfoEval(int attribute)
			{
				// Calls the COM Eval directly instead of going through MiEval.
				return MiAppGis.MI().Eval(GetLayerInfoKom(attribute));
			}

			private bool GetLayerInfoEvalBool(int attribute)
			{
				return GetLayerInfoEval(attribute).ToString().ToBool();
			}

			private void SetMapLayerOnOff(string param, bool valOn)
			{
				SetMapLayer(param, (!valOn) ? "Off" : "On");
			}

			private void SetMapLayer(string param, string val)
			{
        MiAppGis.Mido($"Set Map Window {Map.Id} Layer {MiIndex} {param} {val}");
			}

			#endregion METHODS

			#region *** INNER CLASS / HotLinkInfo ********************************

			/// <summary>
			/// Evaluates the hotlink expression of its layer on every read; nothing is cached.
			/// </summary>
			private class HotLinkInfo : IGisApplication.IMapper.ILayer.HotLinkInfo
			{
				#region *** FIELDS *************************************************

				private readonly LayerInfo _lyrInfo;

				#endregion FIELDS

				public HotLinkInfo(LayerInfo lyrInfo) { this._lyrInfo = lyrInfo; }

				#region *** PROPS / squiggly brackets ********************************

				public string Expression { get { return _lyrInfo.MiAppGis.MI().Eval(string.Format("LayerInfo({0}, {1}, {2})", _lyrInfo.Map.Id, _lyrInfo.MiIndex, 34)); } }

				#endregion PROPS

			}
			#endregion class HotLinkInfo

		}
		#endregion  *** INNER CLASS / LayerInfo ********************************

		#region  *** INNER CLASS / LayersInfo ********************************

		/// <summary>
		/// Counts and names the layers of one mapper; the count is queried on every read.
		/// </summary>
		private class LayersInfo: BaseApplicationGis.BaseMapperInfo.BaseLayersInfo
		{
			private readonly Application _miAppGis;
			private readonly IGisApplication.IMapper _mapperInfo;
			private List<string> _names;

			public LayersInfo(Application gisApp, IGisApplication.IMapper mapperInfo)
			{
				_miAppGis = gisApp;
				_mapperInfo = mapperInfo;
			}

			#region *** PROPS / squiggly brackets ********************************

      public override int Count { get { return int.Parse(_miAppGis.MI().Eval(string.Format("MapperInfo({0},{1})", _mapperInfo.Id, 9))); } }

    public override IGisApplication.IMapper Mapper { get { return _mapperInfo; } }

      #endregion PROPS

			#region *** METHODS ************************************************
		  public override List<string> Names()
			{
      // Names are fetched in batches joined by ";" into one MapBasic expression: the first batch
      // holds three names, later batches four, and the rest is flushed after the loop. Example: 5
      // layers give one call for layers 1–3 and one for 4–5; 0 layers give an empty list with no
      // call.
      _names = new List<string>();

      // Viele Layer-Namen auf einmal
      string kom = "LayerInfo(" + Conversions.ToString(_mapperInfo.Id) + ",{0}," +
          Conversions.ToString(1) + ") & " + '"' + ';' + '"' + " & ";

      string allKom = "";
      var n = 0;
      var Count = this.Count;
      for (int idx = 1; idx <= Count; idx++)
      {
        n = n + 1;
        if (n == 4)
        {
          n = 0;
          // Removes the trailing nine-character joiner, space, ampersand, space, quoted semicolon,
          // space, ampersand, space.
          allKom = allKom.Substring(0, allKom.Length - 9);
          var strArray = _miAppGis.MiEval(allKom).Split(';');
          for(int i = 0; i < strArray.Length; i++)
          { 
            var val = strArray[i];
            _names.Add(val); 
          }
          allKom = "";
        }
        allKom += string.Format(kom, idx);
      }
      if (allKom != "")
      {
        allKom = allKom.Substring(0, allKom.Length - 9);
        var strArray = _miAppGis.MiEval(allKom).Split(';');
        for (int i = 0; i < strArray.Length; i++)
        {
          var val = strArray[i];
          _names.Add(val); 
        }
      }
      return _names;
	  } 
    #endregion METHODS

		}
    #endregion class LayersInfo 

    #region  *** INNER CLASS / GroupLayerInfo ********************************
    /// <summary>
    /// Wraps one group layer by 0-based index or name; only Name, Index, Layers and Visible are
    /// backed by MapInfo, the other members throw.
    /// </summary>
    private class GroupLayerInfo : IGisApplication.IMapper.IGroupLayer
		{
			private readonly Application _miAppGis;
			private List<IGisApplication.IMapper.ILayer> _layers;
			private int _index;
			private string _name;
      private IGisApplication.IMapper _Map;

			#region  *** CTOR / DTOR ********************************************
			public GroupLayerInfo(Application gisApp, IGisApplication.IMapper mapperInfo)
			{
        _miAppGis = gisApp;
				_Map = mapperInfo;
			}

			public GroupLayerInfo(Application gisApp, IGisApplication.IMapper mapperInfo, int layerIndex)
			{
        _miAppGis = gisApp;
        _Map = mapperInfo; 
				_index = layerIndex;
				_name = null;
			}

			public GroupLayerInfo(Application gisApp, IGisApplication.IMapper mapperInfo, string layerName)
			{
        _miAppGis = gisApp;
        _Map = mapperInfo;
				_name = layerName;
				// Runs the name search at construction; if no group layer matches, _index keeps
				// its default 0.
				_index = Index;
      }
      #endregion CTOR / DTOR

      #region *** PROPS / squiggly brackets ********************************

      public string Alias { get { return Name; } }

      /// <summary>
      /// Das Group Layer kann angezeigt werden
      /// </summary>
      public bool DisplayWithinRange
			{
				get { throw new NotImplementedException("DisplayWithinRange"); }
				set { throw new NotImplementedException("Set DisplayWithinRange"); }
			}

      /// <summary>
      /// Das Maximum der Anzeigeskala
      /// </summary>
      public double DisplayZoomMax
			{
				get	{ throw new NotImplementedException("DisplayZoomMax"); }
				set	{ throw new NotImplementedException("Set DisplayZoomMax"); }
			}

      /// <summary>
      /// Das Minimum der Anzeigeskala
      /// </summary>
      public double DisplayZoomMin
			{
				get	{ throw new NotImplementedException("DisplayZoomMin"); }
				set	{ throw new NotImplementedException("Set DisplayZoomMin"); }
			}

			/// <summary>
			/// Das Layer ist aktiv, also sichtbar
			/// </summary>
			public bool Enabled
			{
				get { throw new NotImplementedException("Enabled"); }
				set { throw new NotImplementedException("Set Enabled"); }
			}

			/// <summary>
			/// Der aktuelle Index des Grouplayers
			/// </summary>
			public int Index
			{
				get
				{
					// Searches on every read; when no name matches, the last stored index is
					// returned unchanged.
					var nLayers = Map.GroupLayers.Count;

					for (var i = 1; i <= nLayers; i++)
					{
						if (StringType.StrCmp(_miAppGis.MiEval(string.Format("GroupLayerInfo({0}, {1}, {2})", Map.Id,i, 1)), Name, false) == 0)
						{
							_index = (i - 1);
							break;
						}
					}
					return _index;
				}
				set
        {
          throw new NotImplementedException("Set Index");
				}
			}

			private int MiIndex
			{
				// Uses the field, not Index, so reading it never searches.
				get { return _index + 1; }
			}

			/// <summary>
			/// Die Layer im Group-Layer
			/// </summary>
			public List<IGisApplication.IMapper.ILayer> Layers
			{
				get
				{
					// Rebuilt on each read from the layers whose group id equals this group's
					// 1-based position.
					_layers = new List<IGisApplication.IMapper.ILayer>();

					for (var i = 0; i < Map.Layers.Count; i++)
					{
						if (Map.Layer(i).GroupLayerId == MiIndex)
							_layers.Add(Map.Layer(i));
					}

					return _layers;
				}
			}

			/// <summary>
			/// Mapper des Group-Layers
			/// </summary>
			public IGisApplication.IMapper Map { get { return _Map; } }

			/// <summary>
			/// Der Name des Group-Layers
			/// </summary>
			public string Name
			{
				get
				{
					// An empty name, not only null, is read again from MapInfo.
					if (_name.IsEmpty())
					{
						_name = _miAppGis.MI().Eval(string.Format("GroupLayerInfo({0}, {1}, {2})", Map.Id, MiIndex, 1));
					}

					return _name;
				}
			}

			/// <summary>
			/// Die Transparenz des Group-Layers
			/// </summary>
			public int Transparency
			{
				get { throw new NotImplementedException("Get Transparency"); }
				set { throw new NotImplementedException("Set Transparency"); }
			}

			/// <summary>
			/// Die Sichtbarkeit des Group-Layers
			/// </summary>
			public bool Visible
			{
				get { return _miAppGis.MI().Eval(string.Format("GroupLayerInfo({0},{1},{2})", Map.Id, MiIndex, 3)).ToBool(); }
					
				set { throw new NotImplementedException("Visible"); }
			}
			#endregion PROPS
    }
    #endregion class GroupLayerInfo 


    #region  *** INNER CLASS / GroupLayersInfo ********************************

    /// <summary>
    /// Counts and names the group layers of one mapper.
    /// </summary>
    private class GroupLayersInfo : IGisApplication.IMapper.IGroupLayers
		{
			private readonly Application _miAppGis;
			private readonly IGisApplication.IMapper _mapperInfo;

			#region  *** CTOR / DTOR ********************************************
			public GroupLayersInfo(Application gisApp, IGisApplication.IMapper mapperInfo)
			{
        this._miAppGis = gisApp;
        this._mapperInfo = mapperInfo;
			}
      #endregion CTOR / DTOR

      #region *** PROPS / squiggly brackets ********************************

      #region *** PROPS / PRIVATE squiggly brackets ********************************
      #endregion *** PROPS / PRIVATE squiggly brackets ********************************

      public int Count {
        get {
          // Any error while reading the count gives 0, so Names then returns an empty list.
          try
          {
            return int.Parse(_miAppGis.MI().Eval(string.Format("MapperInfo({0},{1})", _mapperInfo.Id, 29)));
          }
          catch (Exception ex)
          {
            ProjectData.SetProjectError(ex);
            Exception e = ex;
            ProjectData.ClearProjectError();
            return 0;
          }
        }
      }

      public IGisApplication.IMapper Mapper { get { return _mapperInfo; } }

      #endregion PROPS

			#region *** METHODS ************************************************

			public List<string> Names()
			{
				var sRet = new List<string>();
				var nLayers = Count;

        // Group layer positions are 1-based in MapBasic.
        for (int i = 1;i <= nLayers; i++)
        {
          sRet.Add(_miAppGis.MI().Eval(string.Format("GroupLayerInfo({0},{1},{2})", _mapperInfo.Id, i, 1)));
        }

				return sRet;
			}
			#endregion METHODS
		}
    #endregion class GroupLayersInfo

		#endregion INNER CLASSES


  #region Enums
  /// <summary>
  /// Values match the numbers read from layer attribute 38, cast directly to this enum.
  /// </summary>
  private enum LabelOrientations : byte
  {
    Horizontal = 0,
    Paralell = 1,
    Curved = 2
  }

  /// <summary>
  /// Values match the numbers read from layer attribute 25, so the order is not sequential.
  /// </summary>
  private enum LabelVisibility : byte
  {
    VisibilityOn = 3,
    VisibilityOff = 1,
    VisibilityZoom = 2
  }

  private enum LableLinePositions : byte
  {
    Center = 0,
    AboveLeft = 1,
    Above = 2,
    AboveRight = 3,
    Left = 4,
    Right = 5,
    BelowLeft = 6,
    Below = 7,
    BelowRight = 8
  }

  private enum LableLineTypes : byte
  {
    None = 0,
    Simple = 1,
    Arrow = 2
  }


  #endregion 
}

#endregion class MapperInfo

	#region INNER CLASS / TablesInfo ********************************

  /// <summary>
  /// Lists the open tables using 1-based TableInfo positions.
  /// </summary>
  private class TablesInfo: BaseApplicationGis.BaseTablesInfo
  {
      private Application _MiAppGis;

			private Application MiAppGis { get { return _MiAppGis;} }

      public TablesInfo(Application dataGis)
      {
        this._MiAppGis = dataGis;
      }
			/// <summary>
			/// Die Anzahl der geoeffneten Tabellen.
			/// Die Zaehlung startet bei 1.
			/// </summary>
			/// <returns>Die Anzahl der geoeffnete Tabellen.</returns>
			public override int Count { get { return int.Parse(MiAppGis.MiEval("Numtables()", false)); } }

			public override List<string> GetList() { return this.GetList(true); }

			/// <summary>
			/// Die Liste der geoeffneten Tabellen.
			/// Die Zaehlung startet bei 1
			/// </summary>
			/// <returns>Ein Array mit den Namen der geoeffnete Tabellen.</returns>
			public override List<string> GetList(bool includeTemporary)
			{
				var tList = new List<string>();

				var nTabs = Count;

        // The table named Selection is never listed. Without temporary tables, a table is kept
        // only when its TableInfo attribute 7 evaluates false.
        for (var i = 1; i <= nTabs; i++)
        {
          var addIt = false;
          var name = MiAppGis.MiEval(string.Format("TableInfo({0}, {1})", i, 1));
          if (!name.IsEqual("Selection", true))
          {
            if (includeTemporary)
              addIt = true;
            else
              addIt = false == MiAppGis.MiEval(string.Format("TableInfo({0}, {1})", name, 7), false).ToBool();
          }
            if (addIt)
            tList.Add(name);
        }
				return tList;
			}
	} //Class TablesInfo
	#endregion class TablesInfo 

  #endregion TYPES
}
}
