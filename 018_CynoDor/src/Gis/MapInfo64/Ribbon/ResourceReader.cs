/*
 * Looks up ribbon button images inside a compiled resource assembly and loads them as WPF bitmaps.
 * A caller sets FileName to an assembly path. The ResourceManager property then loads that
 * assembly lazily, and ResourceKeys lists its resource names once, lowercased and sorted.
 * GetSmallIconName and GetLargeIconName turn a control's name, parent, tab and type into a search
 * stem with an "_16" or "_32" suffix, and GetBitmapImageName searches the key list for it through
 * a chain of renames and fallbacks. The returned key can be passed to GetIcon, which decodes the
 * stream once and caches the result, missing images included.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Text;
using System.Threading;
using System.Windows.Media.Imaging;
using MapInfo.Types;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
	public class ResourceReader
	{
		/// <summary>
		/// Path of the assembly whose resources are read; set through FileName.
		/// </summary>
		private string _fileName;

		/// <summary>
		/// Lazily created manager over the assembly's ".g" resources; null until the first
		/// successful load, and null again after FileName changes.
		/// </summary>
		private ResourceManager _resourceManager;

		/// <summary>
		/// Cached lowercase, sorted resource names; null until ResourceKeys first reads from a
		/// manager that exists.
		/// </summary>
		private List<string> _resourceKeys;

		/// <summary>
		/// Reports whether filename can be loaded as an assembly. A null or empty name counts as
		/// true without loading anything, and any exception from Assembly.LoadFile yields false. A
		/// successful load stays in the process.
		/// </summary>
		public static bool CheckFile(string filename)
		{
			bool result;
			try
			{
				if (!string.IsNullOrEmpty(filename))
				{
					Assembly.LoadFile(filename);
				}
				result = true;
			}
			catch
			{
				result = false;
			}
			return result;
		}

		public string FileName
		{
			get
			{
				return _fileName;
			}
			set
			{
				_fileName = value;
				// Dropping the cached manager makes the next ResourceManager access load the
				// assembly at the new path.
				_resourceManager = null;
			}
		}

		/// <summary>
		/// Builds the manager on first use, and only when FileName names an existing file. The base
		/// name follows the WPF convention of compiling resources into "&lt;assembly
		/// name&gt;.g.resources", so an assembly named Icons is read as "Icons.g". A load failure
		/// is swallowed and leaves the field null, so each later access tries again.
		/// </summary>
		private ResourceManager ResourceManager
		{
			get
			{
				if (_resourceManager == null && File.Exists(FileName))
				{
					try
					{
						Assembly assembly = Assembly.LoadFile(FileName);
						string name = assembly.GetName().Name + ".g";
						_resourceManager = new ResourceManager(name, assembly);
					}
					catch
					{
					}
				}
				return _resourceManager;
			}
		}

		private List<string> ResourceKeys
		{
			get
			{
				if (_resourceKeys == null)
				{
					// No manager means there is no file yet. An empty list is returned without
					// being cached, so a later call, after FileName points to a real assembly,
					// still builds the list.
					if (ResourceManager == null)
					{
						return new List<string>();
					}
					// Reads the resource set for the thread's current culture, falling back
					// through parent cultures to the neutral resources.
					ResourceSet resourceSet = ResourceManager.GetResourceSet(Thread.CurrentThread.CurrentCulture, createIfNotExists: true, tryParents: true);
					System.Collections.IEnumerable cache = resourceSet;
					// Each entry of a ResourceSet enumerates as a DictionaryEntry. Only the keys
					// are kept, lowercased so that every later lookup compares against a single
					// case.
					_resourceKeys = System.Linq.Enumerable.ToList<string>(
						System.Linq.Enumerable.Select(
							System.Linq.Enumerable.Cast<System.Collections.DictionaryEntry>(cache),
							resource => resource.Key.ToString().ToLower()));
					// Sorting fixes which key FirstOrDefault returns when several keys contain the
					// same search path: the alphabetically first one.
					_resourceKeys.Sort();
					// Only the names are needed here. Releasing the sets frees them, and later
					// GetStream or GetObject calls make the manager load them again.
					ResourceManager.ReleaseAllResources();
				}
				return _resourceKeys;
			}
			// Setting the list replaces the cache; setting null makes the next read rebuild it
			// from the manager.
			set { _resourceKeys = value; }
		}

		/// <summary>
		/// Returns the cached list itself rather than a copy, so changes made by the caller affect
		/// later lookups.
		/// </summary>
		public List<string> GetResourceKeys()
		{
			return ResourceKeys;
		}

		/// <summary>
		/// Maps a name stem with a three-character size suffix, plus a folder, to a resource key.
		/// It tries successively looser search paths and returns the first key that contains the
		/// path ignoring case, or null. Because matching is by substring, a key with folders before
		/// the path or more text after it still matches.
		/// </summary>
		private string GetBitmapImageName(string name, string directory)
		{
			// The last three characters are taken as the size suffix that GetImage appends. For
			// "TableClose_16", extension is "_16" and key is "tableclose".
			string extension = name.Substring(name.Length - 3);
			string key = name.Substring(0, name.Length - 3).ToLower();

			// Renames known stems to the image they share; some cases change the folder searched
			// as well, or only the folder. Each renamed name keeps its suffix.
			switch (key)
			{
				case "tools":
				case "runmapbasic":
					name = "toolmanager" + extension;
					directory = "window";
					break;
				case "setup":
				case "pagesetup":
					name = "margins" + extension;
					break;
				case "closeconnection":
					name = "closedbms" + extension;
					directory = "application";
					break;
				case "tableclose":
					name = "closeTable" + extension;
					break;
				case "findselection":
					name = "findandmark" + extension;
					break;
				case "databasechangetablesymbol":
					name = "changetablesymbol" + extension;
					break;
				case "layoutselect":
					name = "selectcanvas" + extension;
					break;
				case "addbrowser":
					name = "newbrowser" + extension;
					break;
				case "addmap":
					name = "newmap" + extension;
					break;
				case "threedwindow":
					name = "new3dmap" + extension;
					break;
				case "prismwindowbutton":
					name = "newprismmap" + extension;
					break;
				case "mapbrowser":
					name = "newbrowser" + extension;
					break;
				case "addnode":
					name = "addNodes" + extension;
					break;
				case "toolwindowgallery":
					name = "infotool" + extension;
					break;
				case "infowindow":
					name = "infotool" + extension;
					break;
				case "newdocument":
				case "newdocumentwindowgallery":
					name = "newmapper" + extension;
					break;
				case "rulerwindow":
					name = "ruler" + extension;
					break;
				case "statswindow":
					directory = "window";
					break;
				case "statisticswindow":
					name = "statswindow" + extension;
					break;
				case "legendwindow":
					name = "insertlegend" + extension;
					break;
				case "layoutwindow":
					name = "newlayoutpage" + extension;
					break;
				case "redistictwindow":
					name = "redistricter" + extension;
					break;
				case "workspaceexplorerbutton":
					name = "workspaceexplorerwindow" + extension;
					break;
				case "mapoptions":
					directory = "mapping";
					break;
				case "addtolibrary":
					directory = "table";
					break;
				case "select":
					directory = "mapping";
					break;
				case "floatingthemelegendwindow":
					name = "themelegend" + extension;
					break;
				case "mapbasicwindowbutton":
					name = "mapbasicwindow" + extension;
					break;
				case "taskmanagerbutton":
					name = "taskswindow" + extension;
					break;
				case "movetowindow":
					name = "moveto" + extension;
					break;
				case "toolsbutton":
					name = "toolmanager" + extension;
					break;

				case "windowsbutton":
					name = "windowlist" + extension;
					break;

				case "connectionlistbutton":
					name = "connectionswindow" + extension;
					break;

				case "tablelistbutton":
					name = "tablelist" + extension;
					break;

				case "togglestatusbarvisibility":
					name = "statusbar" + extension;
					break;
			}
			// First attempt: folder plus name, for example "table/closeTable_16" after the rename
			// above.
			var resourcePath = directory + "/" + name;
			var resource = ResourceKeys.FirstOrDefault(r => r.IndexOf(resourcePath, StringComparison.CurrentCultureIgnoreCase) >= 0);
			if (resource == null)
			{
				// Try again without a leading "file" in the name
				if (name.StartsWith("file", StringComparison.CurrentCultureIgnoreCase) || resourcePath.StartsWith("home", StringComparison.CurrentCultureIgnoreCase))
				{
					// Drops four characters, the length of "file". For "FileOpen_16" in
					// "application", the path becomes "application/Open_16".
					resourcePath = directory + "/" + name.Substring(4);
					resource = ResourceKeys.FirstOrDefault(r => r.IndexOf(resourcePath, StringComparison.CurrentCultureIgnoreCase) >= 0);
				}
			}
			if (resource == null)
			{
				// Try again without a leading "add" in the name
				if (name.StartsWith("add", StringComparison.CurrentCultureIgnoreCase))
				{
					// Three characters is the length of "add", so "AddLayer_16" is searched as
					// "<folder>/Layer_16".
					resourcePath = directory + "/" + name.Substring(3);
					resource = ResourceKeys.FirstOrDefault(r => r.IndexOf(resourcePath, StringComparison.CurrentCultureIgnoreCase) >= 0);
				}
			}
			if (resource == null)
			{
				// Check to see if the image name starts with the directory... and remove if so
				if (name.StartsWith(directory, StringComparison.CurrentCultureIgnoreCase))
				{
					// For "TableSave_16" under "table", this searches "table/Save_16".
					resourcePath = directory + "/" + name.Substring(directory.Length);
					resource = ResourceKeys.FirstOrDefault(r => r.IndexOf(resourcePath, StringComparison.CurrentCultureIgnoreCase) >= 0);
				}
			}
			if (resource == null)
			{
				// Check to see if the image name starts with SpatialCreate - and remove if so
				if (name.StartsWith("spatialcreate", StringComparison.CurrentCultureIgnoreCase))
				{
					// Thirteen is the length of "spatialcreate".
					resourcePath = directory + "/" + name.Substring(13);
					resource = ResourceKeys.FirstOrDefault(r => r.IndexOf(resourcePath, StringComparison.CurrentCultureIgnoreCase) >= 0);
				}
			}
			if (resource == null)
			{
				// The next steps repeat the same name variants without the folder, so an image
				// filed under another folder can still match.
				resourcePath = name;
				resource = ResourceKeys.FirstOrDefault(r => r.IndexOf(resourcePath, StringComparison.CurrentCultureIgnoreCase) >= 0);
			}
			if (resource == null)
			{
				if (name.StartsWith("file", StringComparison.CurrentCultureIgnoreCase) || resourcePath.StartsWith("home", StringComparison.CurrentCultureIgnoreCase))
				{
					resourcePath = name.Substring(4);
					resource = ResourceKeys.FirstOrDefault(r => r.IndexOf(resourcePath, StringComparison.CurrentCultureIgnoreCase) >= 0);
				}
			}
			if (resource == null && name.StartsWith("add", StringComparison.CurrentCultureIgnoreCase))
			{
				resourcePath = name.Substring(3);
				resource = ResourceKeys.FirstOrDefault(r => r.IndexOf(resourcePath, StringComparison.CurrentCultureIgnoreCase) >= 0);
			}
			if (resource == null && name.StartsWith(directory, StringComparison.CurrentCultureIgnoreCase))
			{
				resourcePath = name.Substring(directory.Length);
				resource = ResourceKeys.FirstOrDefault(r => r.IndexOf(resourcePath, StringComparison.CurrentCultureIgnoreCase) >= 0);
			}
			if (resource == null && name.StartsWith("spatialcreate", StringComparison.CurrentCultureIgnoreCase))
			{
				resourcePath = name.Substring(13);
				resource = ResourceKeys.FirstOrDefault(r => r.IndexOf(resourcePath, StringComparison.CurrentCultureIgnoreCase) >= 0);
			}
			if (resource == null)
			{
				// Last resort: a fixed path chosen by the stem. The stem is recomputed from name,
				// which the first switch may have renamed, so it can differ from the stem examined
				// at the top.
				key = name.Substring(0, name.Length - 3).ToLower();
				switch (key)
				{
					case "toolmanagerctl":
						resourcePath = "toolmanager";
						break;
					case "fileaddworkspace":
						resourcePath = "application/insertworkspace";
						break;
					case "fileuniversaldata":
						resourcePath = "application/openuniversal";
						break;
					case "databasemaintenancebutton":
						resourcePath = "databasemaintenance";
						break;
					case "rasterregstyle":
						resourcePath = "rasterregistration";
						break;
					case "webservicesmaintenancebutton":
						resourcePath = "application/openwms";
						break;
					case "wfsproperties":
						resourcePath = "openwfs";
						break;
					case "wmsproperties":
						resourcePath = "openwms";
						break;
					case "exportimg":
						resourcePath = "exportimage";
						break;
					case "clonewindow":
						resourcePath = "clonemap";
						break;
					case "redrawwindow":
						resourcePath = "redrawwindows";
						break;
					case "recoveroffscreenwindows":
						resourcePath = "redrawwindows";
						break;
					case "clipregiononoff":
						resourcePath = "clipregiontoggle";
						break;
					case "tablesave":
						resourcePath = "table/savetable";
						break;
					case "tablesavecopyas":
						resourcePath = "table/savecopyas";
						break;
					case "tableclose":
						resourcePath = "table/closetable";
						break;
					case "copy":
						resourcePath = "mapping/copy";
						break;
					case "paste":
						resourcePath = "mapping/paste";
						break;
					case "cut":
						resourcePath = "mapping/cut";
						break;
					case "undo":
						resourcePath = "mapping/undo";
						break;
					case "previousview":
						resourcePath = "undo";
						break;
					case "export":
						resourcePath = "exporttable";
						break;
					case "spatialselectioninvertselect":
					case "selectioninvertselect":
					case "invertselect":
						resourcePath = "invert";
						break;
					case "spatialselectionclear":
					case "selectionclear":
						resourcePath = "clear";
						break;
					case "findselection":
						resourcePath = "findmapselection";
						break;
					case "appendrow":
						resourcePath = "appendrows";
						break;
					case "showgridlinestoggle":
						resourcePath = "showgridlines";
						break;
					case "multicolumnsort":
						resourcePath = "sortmulticolumn";
						break;
					case "clearallsort":
						resourcePath = "sortclearsort";
						break;
					case "togglesort":
						resourcePath = "sort_onoff";
						break;
					case "reapplysort":
						resourcePath = "resort";
						break;
					case "tablemodifystructure":
						resourcePath = "modifytablestructure";
						break;
					case "tablepack":
						resourcePath = "packtable";
						break;
					case "tabledelete":
						resourcePath = "deletetable";
						break;
					case "tablerename":
						resourcePath = "renametable";
						break;
					case "databasemakemappable":
						resourcePath = "makedatabasemappable";
						break;
					case "databasechangetablesymbol":
						resourcePath = "changedbmstablesymbol";
						break;
					case "databaseunlinktable":
						resourcePath = "unlinkdbmstable";
						break;
					case "databaserefreshdbmstable":
						resourcePath = "refreshdbmstable";
						break;
					case "rasteraddcontrolpts":
						resourcePath = "rastercontrolpoint";
						break;
					case "mapaddlayers":
						resourcePath = "addlayer";
						break;
					case "mapaddthematic":
						resourcePath = "addtheme";
						break;
					case "mapcreatelegenddesigner":
						resourcePath = "insertlegend";
						break;
					case "select":
						resourcePath = "selectcanvas";
						break;
					case "maqueeselect":
						resourcePath = "mapping/marqueeselect";
						break;
					case "radiusselect":
						resourcePath = "areaselect";
						break;
					case "regionselect":
						resourcePath = "polygonSelect";
						break;
					case "zoomtoselectionlayer":
						resourcePath = "zoomtoentireselectionlayer";
						break;
					case "zoomtoselectedobjects":
						resourcePath = "zoomtoextentsselectedobject";
						break;
					case "zoomtolayer":
						resourcePath = "zoomtoentirelayer";
						break;
					case "movemapto":
						resourcePath = "moveto";
						break;
					case "selectablelabel":
						resourcePath = "selectablelabels";
						break;
					case "clearcustomlabel":
						resourcePath = "clearcustomlabels";
						break;
					case "newredistricterwindow":
						resourcePath = "redistricter";
						break;
					case "assigndistrict":
						resourcePath = "redistricterassign";
						break;
					case "adddistrict":
						resourcePath = "redistricteradd";
						break;
					case "deletedistrict":
						resourcePath = "redistricterdelete";
						break;
					case "maphotlinkoptions":
						resourcePath = "hotlinkoptions";
						break;
					case "createscalebar":
						resourcePath = "mapping/scalebar";
						break;
					case "mapredraw":
						resourcePath = "suspendredraw";
						break;
					case "spatialselectionsqlselect":
						resourcePath = "sqlselect";
						break;
					case "spatialerasetarget":
						resourcePath = "erase";
						break;
					case "spatialeraseoutsidetarget":
						resourcePath = "eraseoutside";
						break;
					case "combine":
					case "combineselectedobjects":
						resourcePath = "combineselectobj";
						break;
					case "combineusingcolumn":
						resourcePath = "combineusingcol";
						break;
					case "splittarget":
						resourcePath = "/split";
						break;
					case "polylinesplitatnode":
						resourcePath = "polylinesplitnode";
						break;
					case "disaggregate":
						resourcePath = "disaggregateobject";
						break;
					case "spatialbuffer":
						resourcePath = "spatial/buffer";
						break;
					case "spatialbuffertable":
						resourcePath = "buffertable";
						break;
					case "spatialconvexhull":
						resourcePath = "convexhull";
						break;
					case "snaptonode":
						resourcePath = "snaptonodes";
						break;
					case "reshape":
						resourcePath = "reshapenodes";
						break;
					case "overlaynode":
						resourcePath = "overlaynodes";
						break;
					case "clean":
						resourcePath = "cleanobjects";
						break;
					case "snap":
						resourcePath = "spatial/snapthin";
						break;
					case "smooth":
						resourcePath = "smoothlines";
						break;
					case "unsmooth":
						resourcePath = "unsmoothlines";
						break;
					case "spatialconverttopolyline":
						resourcePath = "converttopolylines";
						break;
					case "clipregion":
					case "setclipregion":
						resourcePath = "clipregionset";
						break;
					case "layoutnewpage":
						resourcePath = "layout/newlayoutpage";
						break;
					case "layoutdesigneinserttext":
						resourcePath = "layout/inserttextbox";
						break;
					case "layoutaddmaplegend":
						resourcePath = "layout/insertlegend";
						break;
					case "insertroundedrectangle":
						resourcePath = "layout/insertroundrectangle";
						break;
					case "spatialcreateinsertpolygon":
						resourcePath = "insertpolygonregion";
						break;
					case "spatialcreateinsertroundedrectangle":
						resourcePath = "insertroundrectangle";
						break;
					case "spatialconverttoregion":
						resourcePath = "spatial/converttoregions";
						break;
					case "layoutdesigneinsertimage":
						resourcePath = "layout/image";
						break;
					case "wfsrefresh":
						resourcePath = "table/refreshconnection";
						break;
					case "rastertablemaintenancebutton":
						resourcePath = "raster/rastertools";
						break;
					case "librarymaintenancebutton":
					case "addtolibrary":
						resourcePath = "viewEditMetadata";
						break;
					case "webgeocode":
						resourcePath = "table/geocodeserver";
						break;
					case "spatial/geocode":
						resourcePath = "table/geocodesever";
						break;
					case "mapexplorercontrol":
						resourcePath = "workspaceexplorerwindow";
						break;
					case "spatialcreateinsertsymbol":
						resourcePath = "layout/symbol";
						break;
					case "pagesetup":
					case "layout/setup ":
						resourcePath = "layout/margins";
						break;
					case "layoutbringtofront":
						resourcePath = "layout/reorderfront";
						break;
					case "layoutsendtoback":
						resourcePath = "layout/reorderback";
						break;
					// These three cases leave resourcePath as the last path tried, usually name
					// itself unless a prefix step changed it. So "DiscardOverlap_16" is searched
					// as "DiscardOverlap_16_16".
					case "discardoverlap":
					case "allowoverlap":
					case "positionretry":
						break;
					case "removeselectedlayoutitems":
						resourcePath = "layout/removeitems";
						break;
					case "verticalguideline":
						resourcePath = "layout/addvertguideline";
						break;
					case "horizontalguideline":
						resourcePath = "layout/addhorizguideline";
						break;
					case "disableguidelines":
						resourcePath = "layout/showalignbars";
						break;
					case "removeguidelines":
						resourcePath = "layout/clearalignbars";
						break;
					case "snaptoleft":
						resourcePath = "layout/alignleft";
						break;
					case "snaptobottom":
						resourcePath = "layout/alignbottom";
						break;
					case "snaptotop":
						resourcePath = "layout/aligntop";
						break;
					case "snaptoright":
						resourcePath = "layout/alignright";
						break;
					case "togglestatusbarVisibility":
						resourcePath = "window/statusbar";
						break;
					case "layerstyleoverride":
						resourcePath = "layer/applystyles";
						break;
					case "layerlinestyle":
						resourcePath = "layout/linestyle";
						break;
					case "layertextstyle":
						resourcePath = "layout/textstyle";
						break;
					case "layersymbolstyle":
						resourcePath = "layout/symbolstyle";
						break;
					case "layerregionstyle":
						resourcePath = "layout/regionstyle";
						break;
					case "labelrulesautostyle":
						resourcePath = "layer/labelautosize";
						break;
					case "labelrulessplitbutton":
						resourcePath = "layer/labelautosize";
						break;
					case "labelrulesautostylewithcallout":
						resourcePath = "layer/labelautosizecallouts";
						break;
					case "labelrulesautostylewithoverflow":
						resourcePath = "layer/labelautosizeoverflow";
						break;
					case "labelrulesautopos":
						resourcePath = "layer/labelautoposition";
						break;
					case "labelrulesautoposwithcallout":
						resourcePath = "layer/labelautopositioncallout";
						break;
					case "labelrulesautoposwithoverflow":
						resourcePath = "layer/labelautopositionoverflow";
						break;
					case "layerrulesregionlabelcentroid":
						resourcePath = "layer/labelcentroid";
						break;
					case "layerlinelabelcurveddefault":
					case "layerlinelabelcurveddefaultbutton":
						resourcePath = "layer/labelcurved_16x16_c";
						break;
					case "layerlinelabelcurvedwithfallback":
						resourcePath = "layer/labelcurvedfallback_16x16_c";
						break;
					case "layerlinelabelcurvedwithfallbackbutton":
						resourcePath = "layer/labelcurvedfallback_16x16_c";
						break;
					case "layerlinelabelrotated":
						resourcePath = "layer/labelrotated";
						break;
					case "layerlinelabelpoint":
						resourcePath = "layer/labelpoint";
						break;
					case "layerlinelabelhorizontal":
						resourcePath = "layer/labelhorizontal";
						break;
					case "labelpostopright":
						resourcePath = "labelling/anchorpointtopright";
						break;
					case "labelposctrright":
						resourcePath = "labelling/anchorpointcenterright";
						break;
					case "labelposbottomright":
						resourcePath = "labelling/anchorpointbottomright";
						break;
					case "labelpreview":
						resourcePath = "labelling/previewon";
						break;
					case "labeloverlapdownbutton":
						resourcePath = "labelling/labeloverlap";
						break;
					// Any other stem falls back to a generic "ribbonbutton" image with the
					// requested suffix.
					default:
						resourcePath = "ribbonbutton";
						break;
				}
				// The suffix is added here because the mapped paths above are bare stems;
				// "tablesave" becomes "table/savetable_16".
				resourcePath += extension;
				resource = ResourceKeys.FirstOrDefault(r => r.IndexOf(resourcePath, StringComparison.CurrentCultureIgnoreCase) >= 0);
			}
			// Names starting with "linespacing" whose stem ends in "item" never get an image,
			// whatever the searches found.
			if (name.StartsWith("linespacing", StringComparison.CurrentCultureIgnoreCase) && name.Substring(0, name.Length - 3).EndsWith("item", StringComparison.CurrentCultureIgnoreCase))
			{
				resource = null;
			}
			return resource;
		}

		/// <summary>
		/// Searches with the "_16" suffix; the large variant below differs only by using "_32".
		/// Returns a resource key or null.
		/// </summary>
		public string GetSmallIconName(string name, string parentName, string tabName, ControlType controlType)
		{
			return GetImage(name, parentName, tabName, controlType, "_16");
		}

		public string GetLargeIconName(string name, string parentName, string tabName, ControlType controlType)
		{
			return GetImage(name, parentName, tabName, controlType, "_32");
		}

		/// <summary>
		/// Control types with the numeric values listed get no image at all. Every other type is
		/// passed on by its enum name, so that name can be stripped from the end of the control
		/// name.
		/// </summary>
		private string GetImage(string name, string parentName, string tabName, ControlType controlType, string suffix)
		{
			switch ((int)controlType)
			{
				case 5:
				case 7:
				case 10:
				case 11:
				case 16:
				case 27:
					return null;
			}
			return GetImage(name, parentName, tabName, controlType.ToString(), suffix);
		}

		/// <summary>
		/// Turns a control identity into a name stem and a folder. The tab name selects the folder:
		/// four tabs map to differently named folders, and any other tab is used as is. The name
		/// then loses the control type, "MenuItem" and "DropDown" suffixes in that order, followed
		/// by the parent name and "Clipboard" prefixes. For name "MapZoomInButton", type "Button",
		/// parent "Map" and tab "Map", the call becomes GetBitmapImageName("ZoomIn_16", "mapping").
		/// </summary>
		private string GetImage(string name, string parentName, string tabName, string controlType, string suffix)
		{
			string text = tabName;
			switch (text.ToLower())
			{
				case "home":
					text = "application";
					break;
				case "map":
					text = "mapping";
					break;
				case "style":
					text = "layer";
					break;
				case "labels":
					text = "labelling";
					break;
			}
			if (name.EndsWith(controlType, StringComparison.CurrentCultureIgnoreCase))
			{
				name = name.Substring(0, name.Length - controlType.Length);
			}
			if (name.EndsWith("MenuItem", StringComparison.CurrentCultureIgnoreCase))
			{
				name = name.Substring(0, name.Length - "MenuItem".Length);
			}
			if (name.EndsWith("DropDown", StringComparison.CurrentCultureIgnoreCase))
			{
				name = name.Substring(0, name.Length - "DropDown".Length);
			}
			// Remembers the name before prefix stripping, so a control named only after its parent
			// does not end up empty.
			var str = name;
			if (name.StartsWith(parentName, StringComparison.CurrentCultureIgnoreCase))
			{
				name = name.Substring(parentName.Length);
			}
			if (name.StartsWith("Clipboard", StringComparison.CurrentCultureIgnoreCase))
			{
				name = name.Substring("Clipboard".Length);
			}
			// For name "Clipboard" with parent "Clipboard", the first strip leaves nothing, and
			// the stem reverts to "Clipboard".
			if (name == string.Empty)
			{
				name = str;
			}
			return GetBitmapImageName(name + suffix, text);
		}

		/// <summary>
		/// Writes every resource name, lowercased and in sorted order, one per line, replacing any
		/// existing file.
		/// </summary>
		public void SaveResourceKeys(string fileName)
		{
			var stringBuilder = new StringBuilder();
			foreach (string resourceKey in ResourceKeys)
			{
				stringBuilder.AppendLine(resourceKey);
			}
			File.WriteAllText(fileName, stringBuilder.ToString());
		}

		/// <summary>
		/// Decodes the resource stored under an exact key as a BitmapImage. Keys are compared
		/// exactly against the lowercase list, so callers must pass a lowercased key. Any failure
		/// while reading or decoding returns null instead of throwing.
		/// </summary>
		private BitmapImage GetBitmap(string key)
		{
			if (ResourceKeys.Contains(key))
			{
				try
				{
					var bitmapImage = new BitmapImage();
					bitmapImage.BeginInit();
					bitmapImage.StreamSource = (Stream)ResourceManager.GetStream(key);
					bitmapImage.EndInit();
					return bitmapImage;
				}
				catch
				{
					return null;
				}
			}
			return null;
		}

		/// <summary>
		/// Per-reader cache from lowercased icon key to decoded image. A null entry records a key
		/// that had no image, so it is not looked up again.
		/// </summary>
		private readonly Dictionary<string, BitmapImage> _icons = new Dictionary<string, BitmapImage>();

		/// <summary>
		/// Takes a key, such as one returned by GetSmallIconName or GetLargeIconName, and returns
		/// the same BitmapImage instance on every call. Keys that differ only in letter case share
		/// one entry.
		/// </summary>
		public BitmapImage GetIcon(string iconName)
		{
			if (!_icons.ContainsKey(iconName.ToLower()))
			{
				_icons.Add(iconName.ToLower(), GetBitmap(iconName.ToLower()));
			}
			return _icons[iconName.ToLower()];
		}

		/// <summary>
		/// Writes each resource that the manager returns as a System.Drawing.Bitmap to a file under
		/// path, named by its key; entries of any other type are skipped. Keys containing slashes
		/// become subfolders, which are created before saving.
		/// </summary>
		public void Export(string path)
		{
			foreach (string resourceKey in ResourceKeys)
			{
				var image = ResourceManager.GetObject(resourceKey) as Bitmap;
				if (image != null)
					Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(path, resourceKey)));
				image?.Save(Path.Combine(path, resourceKey));
			}
		}
	}
}
