/*
 * Turns MapInfo ribbon and context-menu controls into serializer Control objects, and finds
 * MapInfo or WPF controls and ribbon tabs by name. Name lookups try the application-prefixed name
 * from GetUniqueName first and then the plain name. RefreshMIControls records which MapBasic
 * applications are loaded and sets the _miControlList cache to null when that set changes.
 * GetMIControls walks ribbon tabs, groups and nested control groups, then appends the top-level
 * items of a fixed set of context menus. The split-button and command-button helpers pick the
 * first visible clickable child of a serialized control tree.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using MapInfo.Types;
using System.Windows;
using System.IO;
using CynoDor.Gis.MapInfo64.Serializer;
using CynoDor.Gis.MapInfo64.Error;
using Control = CynoDor.Gis.MapInfo64.Serializer.Control;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
    public partial class RibbonBuilder
    {
        /// <summary>
        /// Snapshot of loaded MBX file names taken the last time the control cache was reset; null
        /// before the first RefreshMIControls call.
        /// </summary>
        private IList<string> MapBasicApplications { get; set; }

        /// <summary>
        /// Gallery groups come first, then ordinary controls; each source is numbered from zero, so
        /// two groups and three controls get indices 0,1 followed by 0,1,2.
        /// </summary>
        private List<Control> GetControls(IMapInfoGalleryGroupCollection mapInfoGalleryControlCollection,
            IMapInfoControlCollection mapInfoControlCollection, string parentName, string tabName)
        {
            var c = mapInfoGalleryControlCollection.Select((t, i) => GetControl(t, i, parentName, tabName)).ToList();
            c.AddRange(mapInfoControlCollection.Select((t, i) => GetControl(t, i, parentName, tabName)));
            return c;
        }

        private List<Control> GetControls(IMapInfoControlCollection mapInfoControlCollection, string parentName,
            string tabName)
        {
            // Returns null rather than an empty list for a missing or empty collection, so callers
            // must check for null.
            if (mapInfoControlCollection == null || mapInfoControlCollection.Count == 0) return null;
            var rt = new List<Control>();

            for (var i = 0; i < mapInfoControlCollection.Count; i++)
            {
                var rc = mapInfoControlCollection[i];
                var c = GetControl(rc, i, parentName, tabName);
                // TabName is set only on converted controls that have a name; unnamed ones keep
                // whatever GetControl gave them.
                if (c.Name != null) c.TabName = tabName;
                rt.Add(c);
            }

            return rt;
        }

        /// <summary>
        /// Maps by matching member name; any ControlType without a case here, including values
        /// added later, becomes Unknown.
        /// </summary>
        private Control.TypeEnum GetControlType(ControlType controlType)
        {
            switch (controlType)
            {
                case ControlType.BackStageButton:
                    return Control.TypeEnum.BackStageButton;
                case ControlType.BackStageSeparator:
                    return Control.TypeEnum.BackStageSeparator;
                case ControlType.BackStageTabItem:
                    return Control.TypeEnum.BackStageTabItem;
                case ControlType.BackStageTabSection:
                    return Control.TypeEnum.BackStageTabSection;
                case ControlType.Button:
                    return Control.TypeEnum.Button;
                case ControlType.ContextMenuItem:
                    return Control.TypeEnum.ContextMenuItem;
                case ControlType.ContextMenuSeparator:
                    return Control.TypeEnum.ContextMenuSeparator;
                case ControlType.CustomControl:
                    return Control.TypeEnum.CustomControl;
                case ControlType.DropDownButton:
                    return Control.TypeEnum.DropDownButton;
                case ControlType.DropDownMenuGroup:
                    return Control.TypeEnum.DropDownMenuGroup;
                case ControlType.GalleryControl:
                    return Control.TypeEnum.GalleryControl;
                case ControlType.GalleryGroup:
                    return Control.TypeEnum.GalleryGroup;
                case ControlType.GalleryItem:
                    return Control.TypeEnum.GalleryItem;
                case ControlType.Image:
                    return Control.TypeEnum.Image;
                case ControlType.MenuItemSeparator:
                    return Control.TypeEnum.MenuItemSeparator;
                case ControlType.RibbonButtonPanel:
                    return Control.TypeEnum.RibbonButtonPanel;
                case ControlType.RibbonMenuItem:
                    return Control.TypeEnum.RibbonMenuItem;
                case ControlType.RibbonSeparator:
                    return Control.TypeEnum.RibbonSeparator;
                case ControlType.SplitButton:
                    return Control.TypeEnum.SplitButton;
                case ControlType.StackPanel:
                    return Control.TypeEnum.StackPanel;
                case ControlType.TextBlock:
                    return Control.TypeEnum.TextBlock;
                case ControlType.ToolButton:
                    return Control.TypeEnum.ToolButton;
                case ControlType.CheckBox:
                    return Control.TypeEnum.CheckBox;
                case ControlType.Unknown:
                    return Control.TypeEnum.Unknown;
                default:
                    return Control.TypeEnum.Unknown;
            }
        }

        /// <summary>
        /// The branch conditions look only at the first child of the MapInfo split control and the
        /// first serialized child, so every pass of the loop takes the same branch. If the MapInfo
        /// control's first child is neither a DropDownMenuGroup nor a StackPanel, nothing is chosen
        /// and the result is null.
        /// </summary>
        private Control GetFirstVisibleCommandButton(IRibbonSplitControl miCtrl, Control control)
        {
            Control rc = null;
            // Children are visited in stored order, not by Index; only an explicit false Visible
            // skips one, and null counts as visible.
            foreach (var c in control.Controls)
            {
                if (c.Visible != null && c.Visible == false) continue;
                // Flat serialized children: the child itself is the candidate.
                if ((miCtrl.Controls.FirstOrDefault()?.ControlType == ControlType.DropDownMenuGroup ||
                     miCtrl.Controls.FirstOrDefault()?.ControlType == ControlType.StackPanel) &&
                    (control.Controls.FirstOrDefault()?.Type != Control.TypeEnum.StackPanel &&
                     control.Controls.FirstOrDefault()?.Type != Control.TypeEnum.DropDownMenuGroup)
                ) rc = c;
                // Serialized children are containers: the candidate is the container's visible
                // child with the lowest Index, or null if it has none or no child list.
                if ((miCtrl.Controls.FirstOrDefault()?.ControlType == ControlType.DropDownMenuGroup ||
                     miCtrl.Controls.FirstOrDefault()?.ControlType == ControlType.StackPanel) &&
                    (control.Controls.FirstOrDefault()?.Type == Control.TypeEnum.StackPanel ||
                     control.Controls.FirstOrDefault()?.Type == Control.TypeEnum.DropDownMenuGroup)
                )
                    rc = c.Controls?.OrderBy(x => x.Index).FirstOrDefault(x => x.Visible == null || x.Visible == true);
                // rc is reassigned on every pass, so a hidden or missing candidate moves the
                // search on to the next child.
                if (rc != null)
                    if (rc.Visible == null || rc.Visible == true)
                        return rc;
            }

            return null;
        }

        /// <summary>
        /// Depth-first search that follows only the lowest-Index visible child at each level. It
        /// returns the first visible Button or ToolButton met on that single path, or null if the
        /// path ends without one.
        /// </summary>
        private Control GetFirstCommandButton(Control control)
        {
            if (control == null) return null;
            // A hidden button is not returned; the search goes on into its own children.
            if (control.Type == Control.TypeEnum.ToolButton || control.Type == Control.TypeEnum.Button)
            {
                if (control.Visible == null || control.Visible == true)
                    return control;
            }

            if (control.Controls == null) return null;
            return GetFirstCommandButton(control.Controls.OrderBy(c => c.Index)
                .FirstOrDefault(c => c.Visible == null || c.Visible == true));
        }

        private string GetCursor(string cursor, string cursorDll)
        {
            // The ToleranceCursorString name is replaced by the ToleranceCursor value before any
            // FILE clause is added.
            if (cursor.IsEqual(ToleranceCursorString)) cursor = ToleranceCursor;
            return !string.IsNullOrEmpty(cursorDll) ? cursor + " FILE " + '\u0022' + cursorDll + '\u0022' : cursor;
        }

    /// <summary>
    /// Without a DLL the icon is a loose file, looked up beside ResourceFilePath and then beside
    /// ResourceFileParentPath; null if neither exists. With a DLL it becomes a WPF pack URI into
    /// that assembly's resources.
    /// </summary>
    private Uri GetUri(string iconName, string iconDll)
        {
            if (string.IsNullOrEmpty(iconName)) return null;

            if (string.IsNullOrEmpty(iconDll))
            {
                var file = Path.Combine(Path.GetDirectoryName(ResourceFilePath), iconName);

                if (!File.Exists(file))
                    file = Path.Combine(Path.GetDirectoryName(ResourceFileParentPath), iconName);

                if (!File.Exists(file)) return null;

                // Only the existence of the file is checked; the resulting URI is a file: URI
                // built from the combined path.
                return new Uri("file:" + file);
            }

            try
            {
                return new Uri("pack://application:,,,/" + iconDll + ";component/" + iconName,
                    UriKind.RelativeOrAbsolute);
            }
            catch (Exception e)
            {
                ErrorHandler.Write(new Exception("Error for Image " + iconName.Highlight() + ": ",
                    e));
                // A malformed URI is logged with the icon name, and null is returned so the caller
                // can go on without an image.
                return null;
            }
        }

        /// <summary>
        /// Looks in WindowsControlList by unique name and then by plain name; any exception is
        /// logged and null returned.
        /// </summary>
        public System.Windows.Controls.Control GetWindowsControl(string name, string app = null)
        {
            try
            {
                return WindowsControlList.FirstOrDefault(c => c.Name.IsEqual(GetUniqueName(name, app)))
                    ?? WindowsControlList.FirstOrDefault(c => c.Name.IsEqual(name));
            }
            catch (Exception e)
            {
                ErrorHandler.Write(e);
            }
            return null;
        }

        /// <summary>
        /// Lookup through MapInfo's remoted objects. A RemotingException on the first try sets the
        /// cached list field to null and tries exactly once more; a second failure is logged and
        /// null returned. Other exception types are not caught here.
        /// </summary>
        private IMapInfoControl GetMIRibbonControl(string name, string app = null)
        {
            try
            {
                return MiControlList.FirstOrDefault(c => c.Name.IsEqual(GetUniqueName(name, app)))
                       ?? MiControlList.FirstOrDefault(c => c.Name.IsEqual(name));
            }
            catch (System.Runtime.Remoting.RemotingException e)
            {
                _miControlList = null;
                ErrorHandler.Write(e);
            }

            try
            {
                return MiControlList.FirstOrDefault(c => c.Name.IsEqual(GetUniqueName(name, app)))
                       ?? MiControlList.FirstOrDefault(c => c.Name.IsEqual(name));
            }
            catch (System.Runtime.Remoting.RemotingException e)
            {
                ErrorHandler.Write(e);
            }

            return null;
        }

        /// <summary>
        /// Compares the loaded MBX file names with the stored snapshot, ignoring case, order and
        /// duplicates. Example: stored {a.mbx} and current {A.MBX} count as unchanged, but current
        /// {a.mbx, b.mbx} triggers a reset. On the first call, or after any change, the snapshot is
        /// replaced and _miControlList is set to null.
        /// </summary>
        public void RefreshMIControls()
        {
            var currentMapBasicApplications = MapInfoApplication.MapBasicApplications.Select(a => a.MbxFileName)
                .ToList();

            if (MapBasicApplications != null)
            {
                // Despite its name, this holds files in the old snapshot that are no longer
                // loaded; the next list holds the newly loaded ones. Together they form the
                // symmetric difference.
                var newMbxFiles = MapBasicApplications
                    .Except(currentMapBasicApplications, StringComparer.OrdinalIgnoreCase).ToList();
                var deletedMbxFiles = currentMapBasicApplications
                    .Except(MapBasicApplications, StringComparer.OrdinalIgnoreCase)
                    .ToList();
                if (newMbxFiles.Any() || deletedMbxFiles.Any()) MapBasicApplications = null;
            }

            // Unchanged set: the cached control list is kept.
            if (MapBasicApplications != null) return;

            MapBasicApplications = currentMapBasicApplications;
            _miControlList = null;
        }

        /// <summary>
        /// Concatenates the top-level controls of a fixed list of context menus in this order;
        /// controls inside groups within these menus are not expanded here.
        /// </summary>
        private List<IMapInfoControl> GetMIContextMenuControls()
        {
            var controlsList = new List<IMapInfoControl>();
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmLegend));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.MapDocumentTabArea));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.MapDocumentPane));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmAddThemeButton));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmThemeIndicator));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmThematicAttribute));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmRasterThemeEditor));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmRasterThemeAttribute));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmPointSingleStyleEditor));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmRegionSingleStyleEditor));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmTextSingleStyleEditor));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmThemeIndicatorParent));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmSimpleAggregationItems));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmAdvancedAggregationItems));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmRasterBrightness));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmRasterTransparency));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmRasterSaturation));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmRasterContrast));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmThematicChart));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmThematicGraduated));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmThematicIndividualStyleBase));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmThematicIndividualStyleObject));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmRegionStyle));
            controlsList.AddRange(GetMIContextMenuControls(ContextMenuId.VmRegionStyleDisplay));
            return controlsList;
        }

        /// <summary>
        /// A context menu that MapInfo does not return gives an empty list, never null, so AddRange
        /// in the caller is always given a list.
        /// </summary>
        private List<IMapInfoControl> GetMIContextMenuControls(ContextMenuId menuId)
        {
            var contextMenu = MapInfoApplication.ContextMenus.GetContextMenu(menuId);

            if (contextMenu == null) return new List<IMapInfoControl>();

            var rt = new List<IMapInfoControl>();

            foreach (var c in contextMenu.Controls)
                try
                {
                    rt.Add(c);
                }
                catch (Exception e)
                {
                    // A failure is logged with the menu id, and the remaining controls are still
                    // collected.
                    ErrorHandler.Write(
                        new Exception("Error getting controls of ContextMenu " + menuId.ToString()
                            .Highlight() + ".", e));
                }

            return rt;
        }

        /// <summary>
        /// Flattens every named tab's named groups and then appends the context-menu controls. A
        /// failing group is logged under its tab name and skipped without stopping the other
        /// groups.
        /// </summary>
        private List<IMapInfoControl> GetMIControls()
        {
            var rt = new List<IMapInfoControl>();

            foreach (var t in MapInfoApplication.Ribbon.Tabs.Where(c => c.Name != null))
            foreach (var g in t.Groups.Where(c => c.Name != null))
                try
                {
                    var controls = GetMIControls(g.Controls);
                    if (controls != null && controls.Count > 0) rt.AddRange(controls);
                }
                catch (Exception e)
                {
                    ErrorHandler.Write(new Exception("Error getting controls of tab " + t.Name
                        .Highlight() + ".", e));
                }

            rt.AddRange(GetMIContextMenuControls());

            // Debug log of the total number of controls read for this MapBasic application.
            ErrorHandler.WriteDebug($"{rt.Count} MapInfo Controls wurden ausgelesen.",
                "GetMIControls " + MapBasicApplication.Name, Gis);

            return rt;
        }

        /// <summary>
        /// Flattens nested control groups in post-order: for group G with children A and B the
        /// result is A, B, G. Returns null for a null or empty collection, which is why callers
        /// test for null.
        /// </summary>
        private List<IMapInfoControl> GetMIControls(IMapInfoControlCollection controls)
        {
            if (controls == null || controls.Count == 0) return null;

            var rt = new List<IMapInfoControl>();

            foreach (IMapInfoControl c in controls)
            {
                if (c is IControlGroup g)
                    try
                    {
                        var controlGroup = GetMIControls(g.Controls);
                        if (controlGroup != null && controlGroup.Count > 0) rt.AddRange(controlGroup);
                    }
                    catch (Exception e)
                    {
                        // If a group's children cannot be read, the error is logged and the group
                        // itself is still added.
                        ErrorHandler.Write(new Exception(
                            "Error getting controls of group " + c.Name.Highlight() + ".", e));
                    }

                rt.Add(c);
            }

            return rt;
        }

        /// <summary>
        /// Controls and tabs of the MapInfo application itself keep their plain name, with null
        /// turned into ""; any other app's name is prefixed, for example app "Foo" and name "Tab1"
        /// give "FooTab1". A null app simply yields the name, because string concatenation treats
        /// null as empty.
        /// </summary>
        public string GetUniqueName(string name, string app)
        {
            return app == AppNameMapInfo ? name ?? "" : app + name;
        }

        /// <summary>
        /// Always resolves against this add-in's own name prefix.
        /// </summary>
        public IRibbonTab GetMapInfoRibbonTab(string controlName)
        {
            return GetMIRibbonTab(controlName, AddInName);
        }

        /// <summary>
        /// A tab whose name matches GroupDeveloper is looked up under a composed name: its
        /// Application, then "TabDeveloper", then TabDeveloperName. Every other tab uses its
        /// UniqueName. Either name then goes through the add-in prefix lookup below.
        /// </summary>
        public IRibbonTab GetMIRibbonTab(CynoDor.Gis.MapInfo64.Serializer.Tab tab)
        {
            return GetMIRibbonTab(tab.Name.IsEqual(GroupDeveloper)
                ? tab.Application + ("TabDeveloper" + TabDeveloperName)
                : tab.UniqueName);
        }

        /// <summary>
        /// The app defaults to AddInName. The prefixed name is tried first, then the plain name; a
        /// missing Tabs collection yields null.
        /// </summary>
        public IRibbonTab GetMIRibbonTab(string name, string app = null)
        {
            return MapInfoApplication.Ribbon?.Tabs?.FirstOrDefault(t => t.Name.IsEqual(GetUniqueName(name, app ?? AddInName)))
                   ?? MapInfoApplication?.Ribbon?.Tabs?.FirstOrDefault(t => t.Name.IsEqual(name));
        }

        /// <summary>
        /// Searches contextual tab groups in their order and returns the first tab whose name
        /// matches name as given, or null if none matches.
        /// </summary>
        public IRibbonTab GetMIContextualRibbonTab(string name, string app = null)
        {
            return MapInfoApplication.Ribbon.ContextualTabGroups.Select(contextualTabGroup =>
                contextualTabGroup.Tabs.FirstOrDefault(c => c.Name.IsEqual(name))).FirstOrDefault(t => t != null);
        }
    }
}
