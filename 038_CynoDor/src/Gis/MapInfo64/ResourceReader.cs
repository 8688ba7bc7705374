/*
 * Loads a managed assembly from a file, reads the names of the resources in its ".g" resource set,
 * and maps ribbon control names onto one of those resource names so the image can be loaded for
 * WPF. Callers set FileName first. The ResourceManager and the sorted, lowercased key list are
 * then built lazily on first use and cached. GetSmallIconName and GetLargeIconName reduce a
 * control's name, parent and tab to a candidate name with a size suffix, and GetBitmapImageName
 * searches the key list through a chain of renames and prefix strips before falling back to a
 * fixed table. GetIcon turns a returned key into a cached BitmapImage, while SaveResourceKeys and
 * Export write the key list or the decodable images to disk.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Text;
using System.Windows.Media.Imaging;
using System.Threading;
using MapInfo.Types;

namespace CynoDor.Gis.MapInfo64
{
    /// <summary>
    /// Holds one assembly path plus lazily built state derived from it: the ResourceManager, the
    /// key list and the icon cache. Nothing here locks, so concurrent callers can build these
    /// caches twice.
    /// </summary>
    public class ResourceReader
    {
        /// <summary>
        /// Reports whether the file can be loaded as an assembly. It returns true when
        /// Assembly.LoadFile succeeds and false when it throws anything. A null or empty name skips
        /// loading entirely and still yields true, so callers cannot use this to tell "no file
        /// given" from "valid file".
        /// </summary>
        public static bool CheckFile(string filename)
        {
            try
            {
                if (!string.IsNullOrEmpty(filename)) Assembly.LoadFile(filename);

                return true;
            }
            catch
            {
                return false;
            }
        }

        private string _fileName;
        /// <summary>
        /// Assigning a path clears the cached ResourceManager, so the next access to
        /// ResourceManager loads the newly named file.
        /// </summary>
        public string FileName
        {
            get { return _fileName; }
            set
            {
                _fileName = value;
                _resourceManager = null;
            }
        }

        private ResourceManager _resourceManager;
        /// <summary>
        /// Builds the manager on first access and caches it. It returns null while FileName names
        /// no existing file or while loading fails. A failure is not remembered, so every later
        /// access tries again. The base name is the assembly's simple name plus ".g"; for an
        /// assembly named Icons that is "Icons.g".
        /// </summary>
        private ResourceManager ResourceManager
        {
            get
            {
                if (_resourceManager == null && File.Exists(FileName))
                {
                    // Any exception from loading the assembly or creating the manager is
                    // swallowed. _resourceManager then stays null, and the getter returns null to
                    // its callers.
                    try
                    {
                        var assembly = Assembly.LoadFile(FileName);
                        var resourceName = assembly.GetName().Name + ".g";
                        _resourceManager = new ResourceManager(resourceName, assembly);
                    }
                    catch
                    {

                    }
                }

                return _resourceManager;
            }
        }
        
        /// <summary>
        /// Returns the cached list instance itself rather than a copy, so a caller that modifies it
        /// also changes what later icon lookups search.
        /// </summary>
        public List<string> GetResourceKeys()
        {
            return ResourceKeys;
        }

        private List<string> _resourceKeys;
        /// <summary>
        /// Built once from the loaded resource set and then cached. While ResourceManager is null,
        /// each call returns a fresh empty list that is not stored, so keys appear once a valid
        /// FileName becomes loadable.
        /// </summary>
        private List<string> ResourceKeys
        {
            get
            {
                if (_resourceKeys == null)
                {
                    if (ResourceManager == null) return new List<string>();
                    // The set is read for the current thread's CurrentCulture. createIfNotExists
                    // loads it from the assembly, and tryParents falls back through parent
                    // cultures to the neutral resources when no culture-specific set exists.
                    var resources = ResourceManager.GetResourceSet(Thread.CurrentThread.CurrentCulture, true, true).Cast<DictionaryEntry>();
                    // Keys are stored lowercased. GetBitmap's exact Contains test and GetIcon,
                    // which lowercases the requested name, depend on this to find a key.
                    _resourceKeys = resources.Select(resource => resource.Key.ToString().ToLower()).ToList();
                    // Sorting fixes the search order, so FirstOrDefault in GetBitmapImageName
                    // returns the alphabetically first key containing a fragment. For example, if
                    // both "a/x_16.png" and "b/x_16.png" exist, the fragment "/x_16" yields
                    // "a/x_16.png".
                    _resourceKeys.Sort();
                    // Releases the resource set that was opened to enumerate keys. Later GetStream
                    // and GetObject calls load resources again on demand.
                    ResourceManager.ReleaseAllResources();
                }

                return _resourceKeys;
            }
            set
            {
                _resourceKeys = value;
            }
        }

        /// <summary>
        /// Turns a candidate name ending in a three-character size suffix (such as "_16" from
        /// GetImage) and a directory into a full resource key, or null. Names shorter than three
        /// characters make Substring throw. It first tries renamed names inside the directory, then
        /// the same names in any directory, then a fixed table keyed by the suffix-less name.
        /// </summary>
        private string GetBitmapImageName(string name, string directory)
        {
            // The last three characters are treated as the size suffix; for "TableClose_16" this
            // is "_16", and the lowercased base "tableclose" drives the switch below.
            var nameExtension = name.Substring(name.Length - 3);
            var key = name.Substring(0, name.Length - 3).ToLower();

            // Known control names are redirected to a different base name, a different directory,
            // or both, with the size suffix re-attached. Unmatched names keep their original
            // casing, and directory keeps the caller's tab folder.
            switch (key)
            {
                case "tools":
                    name = "toolmanager" + nameExtension;
                    directory = "window";
                    break;
                case "runmapbasic":
                    name = "toolmanager" + nameExtension;
                    directory = "window";
                    break;
                case "closeconnection":
                    name = "closedbms" + nameExtension;
                    directory = "application";
                    break;
                case "tableclose":
                    name = "closeTable" + nameExtension;
                    break;
                case "findselection":
                    name = "findandmark" + nameExtension;
                    break;
                case "addtolibrary":
                    directory = "table";
                    break;
                case "statswindow":
                    directory = "window";
                    break;
                case "addnode":
                    name = "addNodes" + nameExtension;
                    break;
                case "addbrowser":
                    name = "newbrowser" + nameExtension;
                    break;
                case "databasechangetablesymbol":
                    name = "changetablesymbol" + nameExtension;
                    break;
                case "mapoptions":
                    directory = "mapping";
                    break;
                case "layoutselect":
                    name = "selectcanvas" + nameExtension;
                    break;
                case "select":
                    directory = "mapping";
                    break;
                case "setup":
                    name = "margins" + nameExtension;
                    break;
                case "pagesetup":
                    name = "margins" + nameExtension;
                    break;
                case "addmap":
                    name = "newmap" + nameExtension;
                    break;
                case "mapbrowser":
                    name = "newbrowser" + nameExtension;
                    break;
                case "legendwindow":
                    name = "insertlegend" + nameExtension;
                    break;
                case "layoutwindow":
                    name = "newlayoutpage" + nameExtension;
                    break;
                case "threedwindow":
                    name = "new3dmap" + nameExtension;
                    break;
                case "prismwindowbutton":
                    name = "newprismmap" + nameExtension;
                    break;
                case "redistictwindow":
                    name = "redistricter" + nameExtension;
                    break;
                case "newdocument":
                    name = "newmapper" + nameExtension;
                    break;
                case "newdocumentwindowgallery":
                    name = "newmapper" + nameExtension;
                    break;
                case "toolwindowgallery":
                case "infowindow":
                    name = "infotool" + nameExtension;
                    break;
                case "workspaceexplorerbutton":
                    name = "workspaceexplorerwindow" + nameExtension;
                    break;
                case "rulerwindow":
                    name = "ruler" + nameExtension;
                    break;
                case "statisticswindow":
                    name = "statswindow" + nameExtension;
                    break;
                case "mapbasicwindowbutton":
                    name = "mapbasicwindow" + nameExtension;
                    break;
                case "taskmanagerbutton":
                    name = "taskswindow" + nameExtension;
                    break;
                case "movetowindow":
                    name = "moveto" + nameExtension;
                    break;
                case "floatingthemelegendwindow":
                    name = "themelegend" + nameExtension;
                    break;
                case "toolsbutton":
                    name = "toolmanager" + nameExtension;
                    break;
                case "windowsbutton":
                    name = "windowlist" + nameExtension;
                    break;
                case "connectionlistbutton":
                    name = "connectionswindow" + nameExtension;
                    break;
                case "tablelistbutton":
                    name = "tablelist" + nameExtension;
                    break;
                case "togglestatusbarvisibility":
                    name = "statusbar" + nameExtension;
                    break;
            }

            // The first candidate combines folder and name, e.g. "Table/closeTable_16" for
            // "TableClose_16" in folder "Table". Casing does not matter because matching ignores
            // case.
            key = directory + "/" + name;

            // The lambda captures the variable key, not its current value. Each reassignment of
            // key below therefore changes what find matches without rebuilding the delegate. A
            // match means the fragment occurs anywhere in a resource key, not that the whole key
            // is equal.
            Func<string, bool> find = r => r.IndexOf(key, StringComparison.CurrentCultureIgnoreCase) >= 0;

            // First attempt: the alphabetically first key containing "directory/name".
            var result = ResourceKeys.FirstOrDefault(find);
            #region keys
            if (result == null)
            {
                // Drops the first four characters of name when name starts with "file" or the
                // combined key starts with "home". For example, "FileOpen_16" in folder
                // "application" is retried as "application/Open_16".
                if (name.StartsWith("file", StringComparison.CurrentCultureIgnoreCase)
                    || key.StartsWith("home", StringComparison.CurrentCultureIgnoreCase))
                {
                    key = directory + "/" + name.Substring(4);
                    result = ResourceKeys.FirstOrDefault(find);
                }
            }

            // Retries without a leading "add" on the name, so "AddLayer_16" in "mapping" becomes
            // "mapping/Layer_16".
            if (result == null && name.StartsWith("add", StringComparison.CurrentCultureIgnoreCase))
            {
                key = directory + "/" + name.Substring(3);
                result = ResourceKeys.FirstOrDefault(find);
            }

            // Retries without the folder name repeated at the front of the name. For example,
            // "LayerLabels_16" in folder "layer" becomes "layer/Labels_16".
            if (result == null && name.StartsWith(directory, StringComparison.CurrentCultureIgnoreCase))
            {
                key = directory + "/" + name.Substring(directory.Length);
                result = ResourceKeys.FirstOrDefault(find);
            }

            // Retries without a leading "spatialcreate"; "SpatialCreateArc_16" in "spatial"
            // becomes "spatial/Arc_16".
            if (result == null && name.StartsWith("spatialcreate", StringComparison.CurrentCultureIgnoreCase))
            {
                key = directory + "/" + name.Substring("spatialcreate".Length);
                result = ResourceKeys.FirstOrDefault(find);
            }

            // The second round repeats the same prefix strips without the folder, so a resource
            // stored under any directory can match. For example, plain "Open_16" can match
            // "application/open_16.png".
            if (result == null)
            {
                key = name;
                result = ResourceKeys.FirstOrDefault(find);
            }

            // Like the folder-qualified step above: this condition tests key, which at this point
            // holds the bare name.
            if (result == null)
            {
                if (name.StartsWith("file", StringComparison.CurrentCultureIgnoreCase)
                    || key.StartsWith("home", StringComparison.CurrentCultureIgnoreCase))
                {
                    key = name.Substring(4);
                    result = ResourceKeys.FirstOrDefault(find);
                }
            }

            if (result == null && name.StartsWith("add", StringComparison.CurrentCultureIgnoreCase))
            {
                key = name.Substring(3);
                result = ResourceKeys.FirstOrDefault(find);
            }

            if (result == null && name.StartsWith(directory, StringComparison.CurrentCultureIgnoreCase))
            {
                key = name.Substring(directory.Length);
                result = ResourceKeys.FirstOrDefault(find);
            }

            if (result == null && name.StartsWith("spatialcreate", StringComparison.CurrentCultureIgnoreCase))
            {
                key = name.Substring("spatialcreate".Length);
                result = ResourceKeys.FirstOrDefault(find);
            }

            // Last resort: name loses its suffix and is lowercased, then mapped to a hand-picked
            // key fragment. Some fragments include a folder and others only part of a file name.
            // Every unmatched name maps to "ribbonbutton", so a generic image is returned whenever
            // a key containing "ribbonbutton" plus the suffix exists.
            if (result == null)
            {
                name = name.Substring(0, name.Length - 3).ToLower();

                switch (name)
                {
                    case "fileaddworkspace":
                        key = "application/insertworkspace";
                        break;
                    case "fileuniversaldata":
                        key = "application/openuniversal";
                        break;
                    case "exportimg":
                        key = "exportimage";
                        break;
                    case "clonewindow":
                        key = "clonemap";
                        break;
                    case "redrawwindow":
                        key = "redrawwindows";
                        break;
                    case "recoveroffscreenwindows":
                        key = "redrawwindows";
                        break;
                    case "tablesave":
                        key = "table/savetable";
                        break;
                    case "tablesavecopyas":
                        key = "table/savecopyas";
                        break;
                    case "tableclose":
                        key = "table/closetable";
                        break;
                    case "copy":
                        key = "mapping/copy";
                        break;
                    case "paste":
                        key = "mapping/paste";
                        break;
                    case "cut":
                        key = "mapping/cut";
                        break;
                    case "undo":
                        key = "mapping/undo";
                        break;
                    case "export":
                        key = "exporttable";
                        break;
                    case "selectioninvertselect":
                    case "spatialselectioninvertselect":
                    case "invertselect":
                        key = "invert";
                        break;
                    case "selectionclear":
                    case "spatialselectionclear":
                        key = "clear";
                        break;
                    case "findselection":
                        key = "findmapselection";
                        break;
                    case "appendrow":
                        key = "appendrows";
                        break;
                    case "showgridlinestoggle":
                        key = "showgridlines";
                        break;
                    case "multicolumnsort":
                        key = "sortmulticolumn";
                        break;
                    case "clearallsort":
                        key = "sortclearsort";
                        break;
                    case "togglesort":
                        key = "sort_onoff";
                        break;
                    case "reapplysort":
                        key = "resort";
                        break;
                    case "tablemodifystructure":
                        key = "modifytablestructure";
                        break;
                    case "tablepack":
                        key = "packtable";
                        break;
                    case "tabledelete":
                        key = "deletetable";
                        break;
                    case "tablerename":
                        key = "renametable";
                        break;
                    case "databasemakemappable":
                        key = "makedatabasemappable";
                        break;
                    case "databasechangetablesymbol":
                        key = "changedbmstablesymbol";
                        break;
                    case "databaseunlinktable":
                        key = "unlinkdbmstable";
                        break;
                    case "databaserefreshdbmstable":
                        key = "refreshdbmstable";
                        break;
                    case "rasteraddcontrolpts":
                        key = "rastercontrolpoint";
                        break;
                    case "mapaddlayers":
                        key = "addlayer";
                        break;
                    case "mapaddthematic":
                        key = "addtheme";
                        break;
                    case "mapcreatelegenddesigner":
                        key = "insertlegend";
                        break;
                    case "select":
                        key = "selectcanvas";
                        break;
                    case "radiusselect":
                        key = "areaselect";
                        break;
                    case "maqueeselect":
                        key = "mapping/marqueeselect";
                        break;
                    case "regionselect":
                        key = "polygonSelect";
                        break;
                    case "zoomtoselectionlayer":
                        key = "zoomtoentireselectionlayer";
                        break;
                    case "zoomtoselectedobjects":
                        key = "zoomtoextentsselectedobject";
                        break;
                    case "zoomtolayer":
                        key = "zoomtoentirelayer";
                        break;
                    case "movemapto":
                        key = "moveto";
                        break;
                    case "selectablelabel":
                        key = "selectablelabels";
                        break;
                    case "clearcustomlabel":
                        key = "clearcustomlabels";
                        break;
                    case "newredistricterwindow":
                        key = "redistricter";
                        break;
                    case "assigndistrict":
                        key = "redistricterassign";
                        break;
                    case "adddistrict":
                        key = "redistricteradd";
                        break;
                    case "deletedistrict":
                        key = "redistricterdelete";
                        break;
                    case "maphotlinkoptions":
                        key = "hotlinkoptions";
                        break;
                    case "createscalebar":
                        key = "mapping/scalebar";
                        break;
                    case "mapredraw":
                        key = "suspendredraw";
                        break;
                    case "spatialselectionsqlselect":
                        key = "sqlselect";
                        break;
                    case "spatialerasetarget":
                        key = "erase";
                        break;
                    case "spatialeraseoutsidetarget":
                        key = "eraseoutside";
                        break;
                    case "combine":
                    case "combineselectedobjects":
                        key = "combineselectobj";
                        break;
                    case "combineusingcolumn":
                        key = "combineusingcol";
                        break;
                    case "splittarget":
                        key = "/split";
                        break;
                    case "polylinesplitatnode":
                        key = "polylinesplitnode";
                        break;
                    case "disaggregate":
                        key = "disaggregateobject";
                        break;
                    case "spatialbuffer":
                        key = "spatial/buffer";
                        break;
                    case "spatialbuffertable":
                        key = "buffertable";
                        break;
                    case "spatialconvexhull":
                        key = "convexhull";
                        break;
                    case "snaptonode":
                        key = "snaptonodes";
                        break;
                    case "reshape":
                        key = "reshapenodes";
                        break;
                    case "overlaynode":
                        key = "overlaynodes";
                        break;
                    case "clean":
                        key = "cleanobjects";
                        break;
                    case "snap":
                        key = "spatial/snapthin";
                        break;
                    case "smooth":
                        key = "smoothlines";
                        break;
                    case "unsmooth":
                        key = "unsmoothlines";
                        break;
                    case "spatialconverttopolyline":
                        key = "converttopolylines";
                        break;
                    case "clipregion":
                        key = "clipregionset";
                        break;
                    case "setclipregion":
                        key = "clipregionset";
                        break;
                    case "toolmanagerctl":
                        key = "toolmanager";
                        break;
                    case "databasemaintenancebutton":
                        key = "databasemaintenance";
                        break;
                    case "rasterregstyle":
                        key = "rasterregistration";
                        break;
                    case "webservicesmaintenancebutton":
                        key = "application/openwms";
                        break;
                    case "wfsproperties":
                        key = "openwfs";
                        break;
                    case "wmsproperties":
                        key = "openwms";
                        break;
                    case "clipregiononoff":
                        key = "clipregiontoggle";
                        break;
                    case "spatialcreateinsertpolygon":
                        key = "insertpolygonregion";
                        break;
                    case "spatialcreateinsertroundedrectangle":
                        key = "insertroundrectangle";
                        break;
                    case "spatialconverttoregion":
                        key = "spatial/converttoregions";
                        break;
                    case "layoutnewpage":
                        key = "layout/newlayoutpage";
                        break;
                    case "layoutdesigneinserttext":
                        key = "layout/inserttextbox";
                        break;
                    case "layoutaddmaplegend":
                        key = "layout/insertlegend";
                        break;
                    case "insertroundedrectangle":
                        key = "layout/insertroundrectangle";
                        break;
                    case "pagesetup":
                        key = "layout/margins";
                        break;
                    case "layout/setup ":
                        key = "layout/margins";
                        break;
                    case "rastertablemaintenancebutton":
                        key = "raster/rastertools";
                        break;
                    case "wfsrefresh":
                        key = "table/refreshconnection";
                        break;
                    case "mapexplorercontrol":
                        key = "workspaceexplorerwindow";
                        break;
                    case "previousview":
                        key = "undo";
                        break;
                    case "spatialcreateinsertsymbol":
                        key = "layout/symbol";
                        break;
                    case "spatial/geocode":
                        key = "table/geocodesever";
                        break;
                    case "librarymaintenancebutton":
                        key = "viewEditMetadata";
                        break;
                    case "addtolibrary":
                        key = "viewEditMetadata";
                        break;
                    case "webgeocode":
                        key = "table/geocodeserver";
                        break;
                    case "removeselectedlayoutitems":
                        key = "layout/removeitems";
                        break;
                    case "layoutdesigneinsertimage":
                        key = "layout/image";
                        break;
                    case "layoutbringtofront":
                        key = "layout/reorderfront";
                        break;
                    case "layoutsendtoback":
                        key = "layout/reorderback";
                        break;
                    case "verticalguideline":
                        key = "layout/addvertguideline";
                        break;
                    case "horizontalguideline":
                        key = "layout/addhorizguideline";
                        break;
                    case "disableguidelines":
                        key = "layout/showalignbars";
                        break;
                    case "removeguidelines":
                        key = "layout/clearalignbars";
                        break;
                    case "snaptoleft":
                        key = "layout/alignleft";
                        break;
                    case "snaptobottom":
                        key = "layout/alignbottom";
                        break;
                    case "snaptotop":
                        key = "layout/aligntop";
                        break;
                    case "snaptoright":
                        key = "layout/alignright";
                        break;
                    case "togglestatusbarvisibility":
                        key = "window/statusbar";
                        break;
                    case "layerstyleoverride":
                        key = "layer/applystyles";
                        break;
                    case "layerlinestyle":
                        key = "layout/linestyle";
                        break;
                    case "layertextstyle":
                        key = "layout/textstyle";
                        break;
                    case "layersymbolstyle":
                        key = "layout/symbolstyle";
                        break;
                    case "layerregionstyle":
                        key = "layout/regionstyle";
                        break;
                    case "labelrulesautostyle":
                        key = "layer/labelautosize";
                        break;
                    case "labelrulessplitbutton":
                        key = "layer/labelautosize";
                        break;
                    case "labelrulesautostylewithcallout":
                        key = "layer/labelautosizecallouts";
                        break;
                    case "labelrulesautostylewithoverflow":
                        key = "layer/labelautosizeoverflow";
                        break;
                    case "labelrulesautopos":
                        key = "layer/labelautoposition";
                        break;
                    case "labelrulesautoposwithcallout":
                        key = "layer/labelautopositioncallout";
                        break;
                    case "labelrulesautoposwithoverflow":
                        key = "layer/labelautopositionoverflow";
                        break;
                    case "layerrulesregionlabelcentroid":
                        key = "layer/labelcentroid";
                        break;
                    case "layerlinelabelcurveddefault":
                        key = "layer/labelcurved_16x16_c";
                        break;
                    case "layerlinelabelcurvedwithfallback":
                        key = "layer/labelcurvedfallback_16x16_c";
                        break;
                    case "layerlinelabelcurveddefaultbutton":
                        key = "layer/labelcurved_16x16_c";
                        break;
                    case "layerlinelabelcurvedwithfallbackbutton":
                        key = "layer/labelcurvedfallback_16x16_c";
                        break;
                    case "layerlinelabelrotated":
                        key = "layer/labelrotated";
                        break;
                    case "layerlinelabelpoint":
                        key = "layer/labelpoint";
                        break;
                    case "layerlinelabelhorizontal":
                        key = "layer/labelhorizontal";
                        break;
                    case "labelpostopright":
                        key = "labelling/anchorpointtopright";
                        break;
                    case "labelposctrright":
                        key = "labelling/anchorpointcenterright";
                        break;
                    case "labelposbottomright":
                        key = "labelling/anchorpointbottomright";
                        break;
                    case "labelpreview":
                        key = "labelling/previewon";
                        break;
                    case "labeloverlapdownbutton":
                        key = "labelling/labeloverlap";
                        break;
                    case "discardoverlap":
                    case "allowoverlap":
                    case "positionretry":
                        key = "labelling/labeloverlap";
                        break;
                    default:
                        key = "ribbonbutton";
                        break;
                }

                #region second
                // The size suffix is re-attached before the final search. For example,
                // "TablePack_16" ends up searching for "packtable_16", and an unmapped name
                // searches for "ribbonbutton_16".
                key = key + nameExtension;
                result = ResourceKeys.FirstOrDefault(find);
                #endregion
            }
            #endregion

            // Line-spacing item controls never get an image, even when a key matched. name still
            // carries the suffix unless the fixed table above ran, so both "item" and "item" plus
            // the suffix are tested as endings.
            if (name.StartsWith("linespacing", StringComparison.CurrentCultureIgnoreCase)
                 && (name.EndsWith("item", StringComparison.CurrentCultureIgnoreCase) || name.EndsWith("item" + nameExtension, StringComparison.CurrentCultureIgnoreCase)))
            {
                result = null;
            }

            // The result is a whole lowercased resource key as stored in ResourceKeys, ready to
            // pass to GetIcon, or null.
            return result;
        }

        /// <summary>
        /// Looks up the 16-pixel variant by passing "_16" as the size suffix that
        /// GetBitmapImageName later splits off.
        /// </summary>
        public string GetSmallIconName(string name, string parentName, string tabName, ControlType controlType)
        {
            return GetImage(name, parentName, tabName, controlType, "_16");
        }

        /// <summary>
        /// Same lookup as GetSmallIconName but with the "_32" suffix, so the search targets keys
        /// containing "_32".
        /// </summary>
        public string GetLargeIconName(string name, string parentName, string tabName, ControlType controlType)
        {
            return GetImage(name, parentName, tabName, controlType, "_32");
        }

        /// <summary>
        /// Control types listed below return null without searching. Any other type continues with
        /// its enum member name, which the string overload uses to trim the control name.
        /// </summary>
        private string GetImage(string name, string parentName, string tabName, ControlType controlType, string suffix)
        {
            switch (controlType)
            {
                case ControlType.ComboBoxEntry:
                case ControlType.EditBoxPopup:
                case ControlType.Label:
                case ControlType.LabelEntry:
                case ControlType.LabelPopup:
                case ControlType.SpinnerEntry:
                case ControlType.Separator:
                case ControlType.Root:
                    return null;
            }

            // ToString gives the enum member's name, e.g. "Label" for ControlType.Label. The
            // overload then strips that word when the control name ends with it.
            return GetImage(name, parentName, tabName, controlType.ToString(), suffix);
        }

        /// <summary>
        /// Normalises ribbon naming into the folder and base name GetBitmapImageName expects. The
        /// tab caption becomes a folder, and the type word, "MenuItem", "DropDown", the parent's
        /// name and "Clipboard" are stripped from the name.
        /// </summary>
        private string GetImage(string name, string parentName, string tabName, string controlType, string suffix)
        {
            var tab = tabName;
            // tabName must not be null because ToLower is called on it. Only the four captions
            // below are renamed; any other tab is used unchanged as the folder, e.g. "Table" stays
            // "Table".
            switch (tab.ToLower())
            {
                case "home":
                    tab = "application";
                    break;
                case "map":
                    tab = "mapping";
                    break;
                case "style":
                    tab = "layer";
                    break;
                case "labels":
                    tab = "labelling";
                    break;
            }

            // Suffixes are removed in this order and each at most once. "ZoomDropDownMenuItem"
            // thus loses "MenuItem" first and then "DropDown", leaving "Zoom".
            if (name.EndsWith(controlType, StringComparison.CurrentCultureIgnoreCase))
                name = name.Substring(0, (name.Length - controlType.Length));
            if (name.EndsWith("MenuItem", StringComparison.CurrentCultureIgnoreCase))
                name = name.Substring(0, (name.Length - "MenuItem".Length));
            if (name.EndsWith("DropDown", StringComparison.CurrentCultureIgnoreCase))
                name = name.Substring(0, (name.Length - "DropDown".Length));

            // Remembered so the name can be restored if the prefix strips below consume it
            // entirely.
            var originalName = name;

            // parentName must not be null, since StartsWith throws on a null argument. For
            // example, "TableClose" under parent "Table" becomes "Close".
            if (name.StartsWith(parentName, StringComparison.CurrentCultureIgnoreCase))
                name = name.Substring(parentName.Length);
            if (name.StartsWith("Clipboard", StringComparison.CurrentCultureIgnoreCase))
                name = name.Substring("Clipboard".Length);
            // If stripping left nothing, the suffix-trimmed name is used instead. A control
            // "Table" under parent "Table" therefore searches for "Table" rather than an empty
            // name.
            if (name == string.Empty) name = originalName;

            // The size suffix is appended here so GetBitmapImageName can split it back off as its
            // last three characters.
            return GetBitmapImageName(name + suffix, tab);
        }

        /// <summary>
        /// Writes every key on its own line in the sorted, lowercased order held in ResourceKeys.
        /// The whole file is replaced, and an empty list produces an empty file.
        /// </summary>
        public void SaveResourceKeys(string fileName)
        {
            var sb = new StringBuilder();
            foreach (var key in ResourceKeys)
            {
                sb.AppendLine(key);
            }
            File.WriteAllText(fileName, sb.ToString());
        }

        /// <summary>
        /// Loads a key only when it exactly equals a stored lowercased key. It returns null when
        /// the key is absent or when reading or decoding throws.
        /// </summary>
        private BitmapImage GetBitmap(string key)
        {
            if (ResourceKeys.Contains(key))
            {
                try
                {
                    var image = new BitmapImage();
                    image.BeginInit();
                    // The image is decoded from the resource stream between BeginInit and EndInit;
                    // decoding errors raised there fall into the catch below.
                    image.StreamSource = ResourceManager.GetStream(key);
                    image.EndInit();

                    return image;
                }
                catch
                {
                    return null;
                }
            }

            return null;
        }

        /// <summary>
        /// Icon cache keyed by lowercased name. null results are cached too, so a missing or
        /// undecodable key is not looked up again.
        /// </summary>
        private readonly Dictionary<string, BitmapImage> _icons = new Dictionary<string, BitmapImage>();
        public BitmapImage GetIcon(string iconName)
        {
            // Lowercasing the requested name lets "Layer/X_16.PNG" and "layer/x_16.png" share one
            // cache entry and match the lowercased keys. A null iconName throws.
            if (!_icons.ContainsKey(iconName.ToLower())) _icons.Add(iconName.ToLower(), GetBitmap(iconName.ToLower()));
            return _icons[iconName.ToLower()];
        }

        /// <summary>
        /// Writes each resource that decodes as a bitmap to a file under path named by its key.
        /// With no loadable assembly, ResourceKeys is empty and nothing is written.
        /// </summary>
        public void Export(string path)
        {
            foreach (var key in ResourceKeys)
            {
                // GetObject returns either an already typed object or a stream, depending on how
                // the resource was stored; both cases are handled below.
                var resource = ResourceManager.GetObject(key);
                var image = resource as System.Drawing.Bitmap;
                // Streams that are not images make the Bitmap constructor throw ArgumentException.
                // Such resources are skipped rather than aborting the export.
                if (image == null && resource is Stream)
                {
                    try
                    {
                        image = new System.Drawing.Bitmap((Stream)resource);
                    }
                    catch (ArgumentException)
                    {
                        image = null;
                    }
                }

                if (image != null)
                {
                    // Keys contain '/' separators, so Path.Combine yields nested relative paths.
                    // CreateDirectory builds every missing folder level before the image is saved.
                    var file = Path.Combine(path, key);
                    Directory.CreateDirectory(Path.GetDirectoryName(file));
                    image.Save(file);
                }
            }
        }
    }
}
