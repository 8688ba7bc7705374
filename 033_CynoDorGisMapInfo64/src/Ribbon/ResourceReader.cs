/*
 * Maps ribbon control names to image resource keys inside the compiled WPF resource set of an
 * assembly loaded from FileName, and turns those keys into BitmapImage icons. GetSmallIconName and
 * GetLargeIconName call GetImage. GetImage returns null for controls without icons, maps the tab
 * name to a resource folder and trims the control name. GetBitmapImageName then searches the
 * lowercased, sorted key list with a chain of substring lookups and remap tables. ResourceManager
 * and ResourceKeys are built lazily on first use and are shared by the lookup, GetIcon,
 * SaveResourceKeys and Export; setting FileName discards the cached manager.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Threading;
using MapInfo.Types;
using System.Windows.Media.Imaging;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
    public class ResourceReader
    {
        #region Public Properties and Methods

        /// <summary>
        /// Returns true when filename is null or empty without loading anything, and also when
        /// Assembly.LoadFile succeeds. Any exception while loading gives false. The loaded assembly
        /// is not stored.
        /// </summary>
        public static bool CheckFile(string filename)
        {
            try
            {
                if (!string.IsNullOrEmpty(filename))
                {
                    Assembly.LoadFile(filename);
                }

                return true;
            }
            catch
            {
                return false;
            }
        }
        #endregion Public Properties and Methods
        #region Private Members
        private string _fileName;
        /// <summary>
        /// Cached manager for the current FileName; it is null until the first successful load and
        /// again after FileName changes.
        /// </summary>
        private ResourceManager _resourceManager;
        /// <summary>
        /// Lowercased, sorted keys of the resource set, cached once read; null means they have not
        /// been read yet.
        /// </summary>
        private List<string> _resourceKeys;
        #endregion Private Members
        #region Object Methods and Properties
        public string FileName
        {
            get => _fileName;
            set
            {
                // Dropping the manager forces the next ResourceManager access to load the newly
                // named file.
                _fileName = value;
                _resourceManager = null;
            }
        }
        #endregion Object Methods and Properties
        #region Private Methods
        /// <summary>
        /// Null when FileName does not exist or the assembly cannot be loaded; GetBitmap and Export
        /// call it directly after reading ResourceKeys.
        /// </summary>
        private ResourceManager ResourceManager
        {
            get
            {
                // A null manager is retried on every access, so a file that is missing or fails to
                // load is checked again next time rather than being remembered as failed.
                if (_resourceManager == null && File.Exists(FileName))
                {
                    try
                    {
                        var assembly = Assembly.LoadFile(FileName);
                        // Compiled WPF resources live in a manifest resource named after the
                        // assembly with a .g suffix, so the base name is built the same way; for
                        // an assembly named Icons this gives Icons.g.
                        string resourceName = assembly.GetName().Name + ".g";
                        _resourceManager = new ResourceManager(resourceName, assembly);
                    }
                    catch
                    {
                    }
                }

                return _resourceManager;
            }
        }
        #endregion Private Methods

        #region Public Properties and Methods
        /// <summary>
        /// Returns the cached list instance once keys are loaded, so changes made by the caller
        /// affect later lookups. An empty list means nothing could be read.
        /// </summary>
        public List<string> GetResourceKeys()
        {
            return ResourceKeys;
        }

        /// <summary>
        /// Depends on ResourceManager, so the first read also triggers the assembly load.
        /// </summary>
        private List<string> ResourceKeys
        {
            get
            {
                if (_resourceKeys == null)
                {
                    // Without a manager, an empty list is returned but not stored, so a later call
                    // can still read keys once the file is available.
                    if (ResourceManager == null)
                    {
                        return new List<string>();
                    }

                    // Reads the set for the thread's CurrentCulture, creating it if needed and
                    // falling back to parent cultures. Keys are lowercased so that GetBitmap's
                    // exact Contains check works with the lowercased names from GetIcon.
                    _resourceKeys = ResourceManager.GetResourceSet(Thread.CurrentThread.CurrentCulture, true, true).Cast<DictionaryEntry>()
                        .Select(resource => resource.Key.ToString().ToLower())
                        .ToList();
                    // Sorting makes the FirstOrDefault substring searches in GetBitmapImageName
                    // deterministic: among several keys that contain the search text, the
                    // alphabetically first wins.
                    _resourceKeys.Sort();
                    // Frees the loaded set once the keys are copied; GetStream and GetObject later
                    // fetch entries again through the same manager.
                    ResourceManager.ReleaseAllResources();
                }
                return _resourceKeys;
            }
            set => _resourceKeys = value;
        }

        /// <summary>
        /// Resolves a resource key for an icon name that already ends in a three-character size
        /// suffix such as _16; a name shorter than three characters makes Substring throw. It tries
        /// progressively looser search texts and returns the first cached key that contains one of
        /// them, or null.
        /// </summary>
        private string GetBitmapImageName(string name, string directory)
        {
            // For AddThematic_16, the suffix is _16 and the base is addthematic; the suffix is
            // reattached to every remapped name and fallback key.
            string suffix = name.Substring(name.Length - 3);
            var nameWithoutSuffix = name.Substring(0, name.Length - 3).ToLower();
            // Known names whose icon has a different file name or folder are remapped first. Cases
            // that set only directory keep the name and move the search to another folder.
            switch (nameWithoutSuffix)
            {
                // Several names share one target, so tools_16 and runmapbasic_16 both become
                // toolmanager_16 in folder window.
                case "tools":
                case "runmapbasic":
                    name = "toolmanager" + suffix;
                    directory = "window";
                    break;

                case "closeconnection":
                    name = "closedbms" + suffix;
                    directory = "application";
                    break;

                case "tableclose":
                    name = "closeTable" + suffix;
                    break;

                case "findselection":
                    name = "findandmark" + suffix;
                    break;

                case "addtolibrary":
                    directory = "table";
                    break;

                case "statswindow":
                    directory = "window";
                    break;

                case "addnode":
                    name = "addNodes" + suffix;
                    break;
                case "addbrowser":
                    name = "newbrowser" + suffix;
                    break;

                case "databasechangetablesymbol":
                    name = "changetablesymbol" + suffix;
                    break;

                case "mapoptions":
                    directory = "mapping";
                    break;

                case "layoutselect":
                    name = "selectcanvas" + suffix;
                    break;

                case "select":
                    directory = "mapping";
                    break;

                case "setup":
                case "pagesetup":
                    name = "margins" + suffix;
                    break;

                case "addmap":
                    name = "newmap" + suffix;
                    break;

                case "mapbrowser":
                    name = "newbrowser" + suffix;
                    break;

                case "legendwindow":
                    name = "insertlegend" + suffix;
                    break;

                case "layoutwindow":
                    name = "newlayoutpage" + suffix;
                    break;

                case "threedwindow":
                    name = "new3dmap" + suffix;
                    break;

                case "prismwindowbutton":
                    name = "newprismmap" + suffix;
                    break;

                case "redistictwindow":
                    name = "redistricter" + suffix;
                    break;

                case "newdocument":
                    name = "newmapper" + suffix;
                    break;

                case "newdocumentwindowgallery":
                    name = "newmapper" + suffix;
                    break;

                case "toolwindowgallery":
                    name = "infotool" + suffix;
                    break;

                case "infowindow":
                    name = "infotool" + suffix;
                    break;

                case "workspaceexplorerbutton":
                    name = "workspaceexplorerwindow" + suffix;
                    break;

                case "rulerwindow":
                    name = "ruler" + suffix;
                    break;

                case "statisticswindow":
                    name = "statswindow" + suffix;
                    break;

                case "mapbasicwindowbutton":
                    name = "mapbasicwindow" + suffix;
                    break;

                case "taskmanagerbutton":
                    name = "taskswindow" + suffix;
                    break;

                case "movetowindow":
                    name = "moveto" + suffix;
                    break;

                case "floatingthemelegendwindow":
                    name = "themelegend" + suffix;
                    break;

                case "toolsbutton":
                    name = "toolmanager" + suffix;
                    break;

                case "windowsbutton":
                    name = "windowlist" + suffix;
                    break;

                case "connectionlistbutton":
                    name = "connectionswindow" + suffix;
                    break;

                case "tablelistbutton":
                    name = "tablelist" + suffix;
                    break;

                case "togglestatusbarvisibility":
                    name = "statusbar" + suffix;
                    break;
            }

            // First try: folder plus name, matched case-insensitively anywhere inside a key, so a
            // key with extra text before or after it also matches.
            var key = directory + "/" + name;
            var imageKey = ResourceKeys.FirstOrDefault(r =>
                r.IndexOf(key, StringComparison.CurrentCultureIgnoreCase) >= 0);
            // The prefix fallbacks each drop one leading word and retry within the folder: file (4
            // characters), add (3), the folder name itself, and spatialcreate (13). Each runs only
            // if every earlier try failed.
            if (imageKey == null)
            {
                // The home test looks at the full key, so it applies only when the folder starts
                // with home. In both cases the first four characters of the name are dropped.
                if (name.StartsWith(@"file", StringComparison.CurrentCultureIgnoreCase) ||
                    key.StartsWith(@"home", StringComparison.CurrentCultureIgnoreCase))
                {
                    key = directory + "/" + name.Substring(4);
                    imageKey = ResourceKeys.FirstOrDefault(r =>
                        r.IndexOf(key, StringComparison.CurrentCultureIgnoreCase) >= 0);
                }
            }
            // For example, if mapping/AddThematic_16 is not found, mapping/Thematic_16 is tried
            // next.
            if (imageKey == null && name.StartsWith(@"add", StringComparison.CurrentCultureIgnoreCase))
            {
                key = directory + "/" + name.Substring(3);
                imageKey = ResourceKeys.FirstOrDefault(r =>
                    r.IndexOf(key, StringComparison.CurrentCultureIgnoreCase) >= 0);
            }

            // Handles names that repeat their folder: in folder mapping, the name MappingZoom_16
            // is retried as mapping/Zoom_16.
            if (imageKey == null && name.StartsWith(directory, StringComparison.CurrentCultureIgnoreCase))
            {
                key = directory + "/" + name.Substring(directory.Length);
                imageKey = ResourceKeys.FirstOrDefault(r =>
                    r.IndexOf(key, StringComparison.CurrentCultureIgnoreCase) >= 0);
            }

            // If the folder-prefix try also failed, spatialcreateinsertpolygon_16 in folder
            // spatial is retried as spatial/insertpolygon_16.
            if (imageKey == null && name.StartsWith(@"spatialcreate", StringComparison.CurrentCultureIgnoreCase))
            {
                key = directory + "/" + name.Substring(13);
                imageKey = ResourceKeys.FirstOrDefault(r =>
                    r.IndexOf(key, StringComparison.CurrentCultureIgnoreCase) >= 0);
            }

            // The second pass repeats the same tries without the folder, matching the bare name
            // anywhere in any key.
            if (imageKey == null)
            {
                key = name;
                imageKey = ResourceKeys.FirstOrDefault(r =>
                    r.IndexOf(key, StringComparison.CurrentCultureIgnoreCase) >= 0);
            }

            // Here key equals the bare name, so the home test is true only when the name itself
            // starts with home.
            if (imageKey == null)
            {
                if (name.StartsWith(@"file", StringComparison.CurrentCultureIgnoreCase) ||
                    key.StartsWith(@"home", StringComparison.CurrentCultureIgnoreCase))
                {
                    key = name.Substring(4);
                    imageKey = ResourceKeys.FirstOrDefault(r =>
                        r.IndexOf(key, StringComparison.CurrentCultureIgnoreCase) >= 0);
                }
            }
            if (imageKey == null && name.StartsWith(@"add", StringComparison.CurrentCultureIgnoreCase))
            {
                key = name.Substring(3);
                imageKey = ResourceKeys.FirstOrDefault(r =>
                    r.IndexOf(key, StringComparison.CurrentCultureIgnoreCase) >= 0);
            }

            if (imageKey == null && name.StartsWith(directory, StringComparison.CurrentCultureIgnoreCase))
            {
                key = name.Substring(directory.Length);
                imageKey = ResourceKeys.FirstOrDefault(r =>
                    r.IndexOf(key, StringComparison.CurrentCultureIgnoreCase) >= 0);
            }

            // 13 is the length of spatialcreate.
            if (imageKey == null && name.StartsWith(@"spatialcreate", StringComparison.CurrentCultureIgnoreCase))
            {
                key = name.Substring(13);
                imageKey = ResourceKeys.FirstOrDefault(r =>
                    r.IndexOf(key, StringComparison.CurrentCultureIgnoreCase) >= 0);
            }


            // Last resort: a table from the suffix-free name to an explicit key, which is then
            // suffixed and searched once more. Unlisted names fall back to ribbonbutton plus the
            // suffix, so a generic icon is returned when such a key exists.
            if (imageKey == null)
            {
                switch (name.Substring(0, name.Length - 3).ToLower())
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

                    case "togglestatusbarVisibility":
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
                    // These three cases leave key as the last value tried above, and the suffix is
                    // then appended to it again; discardoverlap_16 with no prefix match is
                    // searched as discardoverlap_16_16.
                    case "discardoverlap":
                        break;
                    case "allowoverlap":
                        break;
                    case "positionretry":
                        break;

                    default:
                        key = "ribbonbutton";
                        break;
                }
                // Every explicit key gets the size suffix, so application/insertworkspace becomes
                // application/insertworkspace_16 for a small icon.
                key = key + suffix;
                // Same case-insensitive substring search as in the earlier tries; if it finds
                // nothing, null is returned.
                imageKey = ResourceKeys.FirstOrDefault(r =>
                    r.IndexOf(key, StringComparison.CurrentCultureIgnoreCase) >= 0);
            }

            // Line spacing names whose suffix-free part ends in item never get an image, and this
            // overrides any match found above.
            if (name.StartsWith("linespacing", StringComparison.CurrentCultureIgnoreCase)
                && name.Substring(0, name.Length - 3).EndsWith("item", StringComparison.CurrentCultureIgnoreCase))
            {
                imageKey = null;
            }

            return imageKey;
        }

        /// <summary>
        /// Small icons use the _16 suffix and large icons _32. Both return a resource key or null,
        /// not an image; pass the key to GetIcon to load it.
        /// </summary>
        public string GetSmallIconName(string name, string parentName, string tabName, ControlType controlType)
        {
            return GetImage(name, parentName, tabName, controlType, "_16");
        }

        public string GetLargeIconName(string name, string parentName, string tabName, ControlType controlType)
        {
            return GetImage(name, parentName, tabName, controlType, "_32");
        }

        private string GetImage(string name, string parentName, string tabName, ControlType controlType,
            string suffix)
        {
            // Separators, palettes and the color well have no icon, so they return null before any
            // lookup.
            switch (controlType)
            {
                case ControlType.Separator:
                case ControlType.Palette:
                case ControlType.VerticalSeparator:
                case ControlType.HorizontalSeparator:
                case ControlType.ColorWell:
                case ControlType.PenWidthPalette:
                case ControlType.FillPatternPalette:
                    return null;
                default:
                    // ToString gives the enum member's name, which the overload below strips from
                    // the end of the control name.
                    return GetImage(name, parentName, tabName, controlType.ToString(), suffix);
            }
        }

        /// <summary>
        /// tabName and parentName must not be null, because ToLower and StartsWith throw on null.
        /// With name MapAddThematicButton, parent Map, tab Map and type Button, the folder is
        /// mapping and AddThematic_16 is searched in it.
        /// </summary>
        private string GetImage(string name, string parentName, string tabName, string controlType, string suffix)
        {
            #region Find results tab

            string tab = tabName;
            // Ribbon tab captions are translated to resource folder names. Other tabs are used as
            // given, keeping their case, since all later matching ignores case.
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

            #endregion Find results tab

            #region remove unnessary bits

            // These trims run in order and more than one can apply, so a name that still ends in
            // MenuItem or DropDown after losing its type suffix is trimmed again.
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

            #endregion remove unnessary bits

            #region remove unnessary words of the name

            // Keeps the trimmed name so the stripping below can be undone if it removes the whole
            // name.
            var currName = name;

            // An empty parentName matches every name and removes nothing.
            if (name.StartsWith(parentName, StringComparison.CurrentCultureIgnoreCase))
            {
                name = name.Substring(parentName.Length);
            }

            if (name.StartsWith("Clipboard", StringComparison.CurrentCultureIgnoreCase))
            {
                name = name.Substring("Clipboard".Length);
            }

            // With parent Clipboard, the name Clipboard would become empty, so the trimmed name
            // from before the stripping is used instead.
            if (name == String.Empty)
                name = currName;

            #endregion remove unnessary words of the name

            // The suffix is appended here, and GetBitmapImageName relies on it when it splits off
            // the last three characters.
            return GetBitmapImageName(name + suffix, tab);
        }
        #endregion Public Properties and Methods

        #region Diagnostic Methods
        /// <summary>
        /// Writes the cached keys, lowercased and sorted, one per line, replacing any existing
        /// file. With no readable resources, the file is written empty.
        /// </summary>
        public void SaveResourceKeys(string fileName)
        {
            var keys = new System.Text.StringBuilder();
            foreach (var resource in ResourceKeys)
            {
                keys.AppendLine(resource);
            }

            File.WriteAllText(fileName, keys.ToString());
        }
        #endregion

        #region Image helpers
        /// <summary>
        /// Icons by lowercased key, including null results, so a key that failed to load is not
        /// tried again.
        /// </summary>
        private readonly Dictionary<string, BitmapImage> _icons = new Dictionary<string, BitmapImage>();

        private BitmapImage GetBitmap(string key)
        {
            // Exact match only: key must be a full lowercased resource key, such as one returned
            // by the icon name methods.
            if (ResourceKeys.Contains(key))
            {
                try
                {
                    // The image is decoded when EndInit runs, from the manager's stream for this
                    // exact key.
                    var bitmapImage = new BitmapImage();
                    bitmapImage.BeginInit();
                    bitmapImage.StreamSource = ResourceManager.GetStream(key);
                    bitmapImage.EndInit();
                    return bitmapImage;
                }
                catch
                {
                    // Any failure while reading the stream or decoding the image gives null.
                    return null;
                }
            }

            return null;
        }

        /// <summary>
        /// Returns null when the key is unknown or fails to decode, and caches that null; iconName
        /// must not be null.
        /// </summary>
        public BitmapImage GetIcon(string iconName)
        {
            // Lowercasing matches the lowercased key list and makes the cache case-insensitive.
            if (!_icons.ContainsKey(iconName.ToLower()))
                _icons.Add(iconName.ToLower(), GetBitmap(iconName.ToLower()));
            return _icons[iconName.ToLower()];
        }

        /// <summary>
        /// Writes each resource that loads as a System.Drawing.Bitmap under path, using its key as
        /// a relative file path. Slashes in the key become subfolders, created on demand. With no
        /// readable resources the key list is empty and nothing is written.
        /// </summary>
        public void Export(string path)
        {
            foreach (var key in ResourceKeys)
            {
                // The as cast yields null for entries of any other type, and those are skipped.
                var image = ResourceManager.GetObject(key) as Bitmap;
                // Path.Combine keeps the key's forward slashes, which Windows accepts as
                // separators, so GetDirectoryName yields the subfolder to create.
                var filepath = Path.Combine(path, key);
                if (image != null)
                    Directory.CreateDirectory(Path.GetDirectoryName(filepath));
                image?.Save(filepath);
            }
        }

        #endregion
    }
}
