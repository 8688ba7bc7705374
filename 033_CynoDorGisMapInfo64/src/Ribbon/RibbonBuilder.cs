/*
 * Loads an add-in's ribbon description from a resource file and builds the matching controls into
 * the running MapInfo Pro user interface. The constructor resolves a version-specific resource
 * path and loads it into the serializer's Ribbon model. CreateRibbons then runs a fixed sequence
 * over that model: it remaps runtime application names, fills the backstage, adds tabs and loose
 * controls, then fills context menus and the map mini toolbar. MapinfoRibbon builds a cached
 * mirror of the host's own tabs and groups so that InsertRibbonControl can find parent tabs by
 * name. Several lists and the Gis wrapper are created lazily on first read and reused afterwards.
 */
using CynoDor.Gis.MapInfo64.Command;
using CynoDor.Gis.MapInfo64.Serializer;
using MapInfo.Types;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using CynoDor.Gis.MapInfo64.Error;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
    using Control = CynoDor.Gis.MapInfo64.Serializer.Control;
    using ContextMenu = CynoDor.Gis.MapInfo64.Serializer.ContextMenu;
    using Ribbon = CynoDor.Gis.MapInfo64.Serializer.Ribbon;

    public partial class RibbonBuilder
    {
        /// <summary>
        /// Shared name constants. AppNameMapInfo and AppNameMapInfoRuntime are the Application
        /// values swapped by ModifyMapInfoRuntimeControls. ContextMenuSeparatorParent and
        /// BackStageOptionTabName decide where CreateRibbonTabs sends controls that have no tab.
        /// </summary>
        public const string AnyTable = "*";
        public const string AppNameMapInfo = "MapInfo";
        public const string AppNameMapInfoRuntime = "MapInfoRT";
        public const string MapInfoControlResource = "MapInfo.Controls.Properties.Resources";
        public const string ResourceEndString = ".resources";
        public const string ResourceXmlVersion = "3.0";
        public const string GroupDeveloper = "DEVELOPER";
        public const string BackStageOptionTabName = "MiBackstageOptionUiGroup0815";
        public const string ContextMenuSeparatorParent = "Shortcut";
        public const string ApplicationProject = "Project";
        public const string AutoStartMacro = "AutoStart";
        public const string AutoEndeMacro = "AutoEnde";
        public const string TabLayerStyle = "TabLayerStyle";
        public const string TabLayerLabeling = "TabLayerLabeling";
        public const string EmptyHelpIdInDebug = " (0)";

        public ApplicationInfo AppInfo { get; }

        public event CommandEventHandler CommandEvent;
        /// <summary>
        /// Raises CommandEvent with this builder as sender. The null-conditional call makes raising
        /// the event with no subscribers a no-op.
        /// </summary>
        protected void OnCommandEvent(CommandEventArgs e)
        {
            CommandEvent?.Invoke(this, e);
        }

        #region Fields

        /// <summary>
        /// Backing field for MapinfoRibbon. It holds the mirror of the host ribbon once that has
        /// been read.
        /// </summary>
        private Ribbon _mapinfoRibbon;
        /// <summary>
        /// Backing fields for MiControlList and ControlList. Each is filled on first read and then
        /// reused.
        /// </summary>
        private List<IMapInfoControl> _miControlList;
        private List<BaseControl> _controlList;
        /// <summary>
        /// Backing field for the lazy Gis property. The constructor's miGis argument is not stored
        /// here: Version and IsRuntime are read from miGis, while the resource path uses Gis.
        /// </summary>
        private MapInfoGis _gis;
        private ResourceReader _resourceReader;
        private MapInfoControlResourceReader _mapInfoControlResourceReader;

        #endregion

        #region Properties
        private List<System.Windows.Controls.Control> WindowsControlList { get; } = new List<System.Windows.Controls.Control>();
        private List<string> TableOpenInFrontMapper { get; } = new List<string>();
        private List<TableOpenInfo> TableOpen { get; } = new List<TableOpenInfo>();
        private Dictionary<int, string> EditableLayerInMapper { get; } = new Dictionary<int, string>();
        private string ToleranceCursor { get; set; } = "309";
        private const string ToleranceCursorString = "tolerancecursor";

        /// <summary>
        /// Resolves the resource file by trying paths from most to least specific. With
        /// resourceFilePath "dir\ribbon.xml" and a host version of 19.0.3, it tries
        /// "dir\19.0.3\ribbon.xml", then "dir\19\ribbon.xml", then "dir\ribbon.xml" itself.
        /// </summary>
        public RibbonBuilder(IMapInfoPro mapInfoApplication, IMapBasicApplication mbApplication, string addInName, MapInfoGis miGis, string resourceFilePath, string mapBasicAddInName, string resourceDefaultNameSpace = null, FrameworkElement aboutUserControl = null, string xmlVersion = "2.0", Control.EditionFlagsEnum currentEdition = Control.EditionFlagsEnum.None, List<ExcludeControl> excludeControls = null)
        {
            MapInfoApplication = mapInfoApplication;
            MapBasicApplication = mbApplication;
            // An empty or null addInName falls back to mapBasicAddInName, so the two names can be
            // equal.
            AddInName = !string.IsNullOrEmpty(addInName) ? addInName : mapBasicAddInName;
            MapBasicAddInName = mapBasicAddInName;
            // Gis is the lazy property, so this line creates a MapInfoGis from MapInfoApplication.
            // That only works because MapInfoApplication was assigned above.
            ResourceFilePath = Path.Combine(Path.GetDirectoryName(resourceFilePath), Gis.Version.ToString(), Path.GetFileName(resourceFilePath)); //make path version dependent first
            if (!File.Exists(ResourceFilePath))
            {
                ResourceFilePath = Path.Combine(Path.GetDirectoryName(resourceFilePath), Gis.Version.Major.ToString(), Path.GetFileName(resourceFilePath));
            }
            if (!File.Exists(ResourceFilePath))
            {
                ResourceFilePath = resourceFilePath;
            }
            // When none of the three candidates exists, the exception reports the path as passed
            // in, not the versioned variants.
            if (!File.Exists(ResourceFilePath))
            {
                throw new FileNotFoundException(AddInName.Highlight() + " No resource file found. Please contact your Administrator.", resourceFilePath);
            }

            ResourceDefaultNameSpace = resourceDefaultNameSpace;
            AboutUserControl = aboutUserControl;
            XmlVersion = xmlVersion;
            // True only for host versions strictly below 19.0.3.
            PreMi1903 = miGis.Version < new Version(19, 0, 3);
            IsRuntime = miGis.IsRuntime;
            // The XmlVersion "1.0" is read by the older serializer and wrapped in the current
            // model. Any other value, including the default "2.0", goes through Ribbon.Load, which
            // also receives the add-in name, the edition and the exclusion list.
            ApplicationRibbon = XmlVersion == "1.0" ? new Ribbon(SerializerV1.Ribbon.Load(ResourceFilePath, ResourceDefaultNameSpace)) : Ribbon.Load(ResourceFilePath, AddInName, ResourceDefaultNameSpace, currentEdition, excludeControls);
            // AppInfo is never null: a missing ApplicationInfo in the XML becomes an empty
            // instance.
            AppInfo = ApplicationRibbon.ApplicationInfo ?? new ApplicationInfo();
        }
        private string TabDeveloperName { get; set; }
        public string XmlVersion { get; }
        private IMapInfoPro MapInfoApplication { get; }
        private IMapBasicApplication MapBasicApplication { get; }
        private string AddInName { get; }
        private string MapBasicAddInName { get; }
        private string ResourceFilePath { get; }
        private string ResourceFileParentPath
        {
            get
            {
                // DirectoryInfo on a file path treats the file as a directory, so Parent is the
                // folder containing the resource file. The value is null only when the path is a
                // root.
                return new DirectoryInfo(ResourceFilePath).Parent?.FullName;
            }
        }
        private string ResourceDefaultNameSpace { get; }
        private FrameworkElement AboutUserControl { get; }
        private IBackStageTabItem RtOptionsTab { get; set; }
        private IWrapPanel RtOptionsGroupControl { get; set; }

        private bool PreMi1903 { get; }
        #endregion
        #region Properties

        private bool IsRuntime { get; }
        public Ribbon ApplicationRibbon { get; }

        /// <summary>
        /// Builds the model of the host ribbon once and returns the same object afterwards. Later
        /// changes to the host ribbon are not reflected unless Tabs is reset to null.
        /// </summary>
        public Ribbon MapinfoRibbon
        {
            get
            {
                if (_mapinfoRibbon == null)
                {
                    _mapinfoRibbon = new Ribbon();
                }

                // A null Tabs list means the host ribbon has not been read yet. This is what
                // limits the copy to one run.
                if (_mapinfoRibbon != null && _mapinfoRibbon.Tabs == null)
                {
                    _mapinfoRibbon.Tabs = new List<Tab>();

                    for (var i = 0; i < MapInfoApplication.Ribbon.Tabs.Count; i++)
                    {
                        var miTab = MapInfoApplication.Ribbon.Tabs[i];
                        // Tabs with an empty name are skipped, but Index keeps the host position
                        // i. For example, with host tabs A, an unnamed tab and B, tab B gets Index
                        // 2.
                        if (!miTab.Name.IsEmpty())
                        {
                            var tab = new Tab
                            {
                                Index = i,
                                Name = miTab.Name,
                                Caption = miTab.Caption,
                                KeyTip = miTab.KeyTip,
                                Application = AppNameMapInfo,
                                Groups = new List<Group>()
                            };

                            for (var z = 0; z < miTab.Groups.Count; z++)
                            {
                                var groupControl = miTab.Groups[z];

                                var group = new Group
                                {
                                    Index = z,
                                    Name = groupControl.Name,
                                    Caption = groupControl.Caption,
                                    KeyTip = GetValue(groupControl.KeyTip),
                                    Application = AppNameMapInfo,
                                    Controls = GetControls(groupControl.Controls, groupControl.Name, tab.Name.Substring(3)),
                                    TabName = tab.Name
                                };

                                tab.Groups.Add(group);
                            }

                            _mapinfoRibbon.Tabs.Add(tab);
                        }
                    }
                }
                return _mapinfoRibbon;
            }
        }

        /// <summary>
        /// Built once by GetMIControls on first access.
        /// </summary>
        private IEnumerable<IMapInfoControl> MiControlList => _miControlList ?? (_miControlList = GetMIControls());
        private IRibbonCustomControl AddinAboutSection { get; set; }
        private IRibbonButtonControl AddInOption { get; set; }

        #endregion
        private string AboutSectionName => AddInName + "AddInSection";

        private string OptionGroupName => AddInName + "OptionGroup";
        /// <summary>
        /// Built once by GetControls on first access. GetParentControls searches this list.
        /// </summary>
        public List<BaseControl> ControlList => _controlList ?? (_controlList = GetControls());

        private MapInfoGis Gis => _gis ?? (_gis = new MapInfoGis(MapInfoApplication));

        private bool HasSelection => !string.IsNullOrEmpty(SelectionBaseTable);

        /// <summary>
        /// True only when there is a selection and EditableLayer matches the selection's base table
        /// by IsEqual.
        /// </summary>
        private bool SelectionEditable => HasSelection && EditableLayer.IsEqual(SelectionBaseTable, true);

        private string SelectionBaseTable { get; set; }

        private bool HasEditableLayer => !string.IsNullOrEmpty(EditableLayer);

        private string EditableLayer { get; set; }
        private WindowType? FrontWindowType { get; set; }


        public void CreateRibbons(string tabDeveloperName)
        {
            TabDeveloperName = tabDeveloperName;
            CreateRibbons();
        }
        public void CreateRibbons()
        {
            PrepareCommandDefaults();
            ModifyMapInfoRuntimeControls(ApplicationRibbon);
            CreateBackStageTabs(ApplicationRibbon);
            CreateRibbonTabs(ApplicationRibbon);
            CreateContextMenus(ApplicationRibbon);
            CreateMiniToolbars(ApplicationRibbon);
            SetCommandDefaults();
        }

        /// <summary>
        /// Only in the runtime host, this rewrites every tab, group and nested control whose
        /// Application is "MapInfoRT" to "MapInfo". The later steps then treat these entries like
        /// desktop entries. The model is changed in place.
        /// </summary>
        private void ModifyMapInfoRuntimeControls(Ribbon ribbonXml)
        {
            if (!IsRuntime)
            {
                return;
            }
            foreach (var tab in ribbonXml.Tabs)
            {
                if (!string.IsNullOrEmpty(tab.Application) && tab.Application.IsEqual(AppNameMapInfoRuntime, true))
                {
                    tab.Application = AppNameMapInfo;
                }
                foreach (var group in tab.Groups)
                {
                    if (!string.IsNullOrEmpty(group.Application) && group.Application.IsEqual(AppNameMapInfoRuntime, true))
                    {
                        group.Application = AppNameMapInfo;
                    }
                    ModifyMapInfoRuntimeControls(group.Controls);
                }
            }
        }

        /// <summary>
        /// Walks the control tree depth first. The recursion stops at controls whose Controls list
        /// is null.
        /// </summary>
        private void ModifyMapInfoRuntimeControls(List<Control> controls)
        {
            if (controls == null)
            {
                return;
            }
            foreach (var control in controls)
            {
                if (!string.IsNullOrEmpty(control.Application) && control.Application.IsEqual(AppNameMapInfoRuntime, true))
                {
                    control.Application = AppNameMapInfo;
                }
                ModifyMapInfoRuntimeControls(control.Controls);
            }
        }

        /// <summary>
        /// Does nothing when the XML defines no map mini toolbar. Otherwise it adds all of the mini
        /// toolbar's controls.
        /// </summary>
        private void CreateMiniToolbars(Ribbon ribbonXml)
        {
            if (ribbonXml?.MapMiniToolBar == null)
            {
                return;
            }

            CreateMiniToolbars(null, ribbonXml);
        }

        /// <summary>
        /// A given control is added to the host mini toolbar on its own. Without one, the XML mini
        /// toolbar's controls are used, and an empty list is passed when that is missing too.
        /// </summary>
        public void CreateMiniToolbars(Control control, Ribbon ribbonXml)
        {
            var controls = new List<Control>();
            if (control != null)
            {
                controls.Add(control);
            }
            else if (ribbonXml.MapMiniToolBar != null)
            {
                controls = ribbonXml.MapMiniToolBar.Controls;
            }

            AddChildren(MapInfoApplication.ContextMenus.MapMiniToolBar, controls);
        }

        private void CreateContextMenus(Ribbon ribbonXml)
        {
            if (ribbonXml?.ContextMenus == null)
            {
                return;
            }

            // Each XML context menu is added in its own call. The menu's name is also passed as
            // the parent context.
            foreach (var menu in ribbonXml.ContextMenus)
            {
                CreateContextMenus(null, menu.Name, menu);
            }
        }

        /// <summary>
        /// Works in two modes. With menuXml null, the single control is added to the menu named by
        /// parentscontext. Otherwise all of menuXml's controls go to the menu named by
        /// menuXml.Name.
        /// </summary>
        public void CreateContextMenus(Control control, string parentscontext, ContextMenu menuXml)
        {
            var controls = new List<Control>();
            if (menuXml == null)
            {
                controls.Add(control);
            }
            
            // Enum.Parse is case-sensitive and throws ArgumentException when the name is not a
            // ContextMenuId member. So every menu name in the XML must match the enum exactly.
            var miId = menuXml == null ? (ContextMenuId)Enum.Parse(typeof(ContextMenuId), parentscontext): (ContextMenuId)Enum.Parse(typeof(ContextMenuId), menuXml.Name);
            var miMenu = MapInfoApplication.ContextMenus.GetContextMenu(miId);
            // When the host returns no menu for the id, nothing is added and no error is raised.
            if (miMenu != null)
            {
                AddChildren(miMenu, menuXml == null ? controls : menuXml.Controls);
            }
        }

        private void CreateBackStageTabs(Ribbon ribbonXml)
        {
            // The About section is only added when a WPF control was given. The control is wrapped
            // through the add-in pipeline adapters so that the ResourceHost control can show it.
            if (AboutUserControl != null)
            {
                var backstageMenu = MapInfoApplication.BackStage.GetBackStageTab(BackStageTabs.About);
                AddinAboutSection = backstageMenu.Controls.Add(AboutSectionName, AddInName, ControlType.ResourceHost) as IRibbonCustomControl;
                AddinAboutSection?.SetContent(new NativeHandleContractInsulator(System.AddIn.Pipeline.FrameworkElementAdapters.ViewToContractAdapter(AboutUserControl)));
            }

            var optionsTab = MapInfoApplication.BackStage.GetBackStageOptionTab();
            // Because && binds tighter than ||, this returns when the XML has no option tab, or
            // when the host has no options tab and this is not the runtime. In the runtime, a
            // missing options tab still goes on, and each control takes the runtime path below.
            if (ribbonXml?.BackStageOptionTab == null || optionsTab == null&&!IsRuntime)
            {
                return;
            }

            foreach (var control in ribbonXml.BackStageOptionTab.Controls)
            {
                CreateBackStageTabs(control, optionsTab);
            }
        }

        /// <summary>
        /// Adds one option button. With a host options tab, the button goes into OptionGroupName,
        /// owned by MapBasicAddInName or else AddInName. Without one, in the runtime, a custom
        /// backstage tab is built instead; outside the runtime nothing is added. A null control is
        /// ignored.
        /// </summary>
        public void CreateBackStageTabs(Control control, IBackStageOptionTab optTab)
        {
            if (control == null)
            {
                return;
            }
            // A null optTab from callers such as CreateRibbonTabs is resolved by asking the host
            // again.
            var optionsTab = optTab ?? MapInfoApplication.BackStage.GetBackStageOptionTab();
            if (optionsTab != null)
            {
                var newControl = (IRibbonButtonControl)optionsTab.AddOption(OptionGroupName, control.UniqueName, control.Caption, MapBasicAddInName ?? AddInName, ControlType.Button);
                // Each icon and visibility assignment has its own try block. A failing icon is
                // logged and the button is still configured.
                try
                {
                    newControl.SmallIcon = GetUri(control.SmallIconName, control.IconDll);
                }
                catch (Exception e)
                {
                    ErrorHandler.Write(e); 
                }

                try
                {
                    newControl.LargeIcon = GetUri(control.LargeIconName, control.IconDll);
                }
                catch (Exception e)
                {
                    ErrorHandler.Write(e); 
                }
                try
                {
                    if (control.Visible != null)
                    {
                        newControl.Visible = control.Visible ?? true;
                    }
                }
                catch (Exception e)
                {
                    ErrorHandler.Write(e); 
                }

                ModifyCommandControl(newControl, control, false);

                newControl.ToolTip = (IRibbonToolTip)CreateMIToolTip(control);
                newControl.ContextHelpIdentifier = control.HelpId;

                // Only the last created option button is kept here. When several option controls
                // exist, earlier ones are no longer referenced.
                AddInOption = newControl;

                return;
            }

            if (IsRuntime)
            {
                #region Create RuntimeMap OptionsTab

                // The cached tab is looked up by name first, so an existing "RtOptionsTab" is
                // reused and not inserted a second time.
                if (RtOptionsTab == null)
                {
                    RtOptionsTab = MapInfoApplication.BackStage.Controls.FirstOrDefault(c => c.Name == "RtOptionsTab") as IBackStageTabItem;
                }

                if (RtOptionsTab == null)
                {
                    // Inserting at position 0 makes this the first backstage entry. The headers
                    // and the settings panel are only created along with the tab, never for a
                    // reused tab.
                    RtOptionsTab = MapInfoApplication.BackStage.Controls.Insert(0, "RtOptionsTab", "Optionen", ControlType.BackStageTabItem) as IBackStageTabItem;
                    if (RtOptionsTab == null)
                    {
                        return;
                    }

                    // Create Header Control
                    var header = RtOptionsTab.Controls.Add("OptionsTabHeader", "Optionen", ControlType.TextBlock) as ITextBlock;
                    if (header != null)
                    {
                        header.FontSize = 40;
                        header.LeftMargin = 15;
                    }

                    var miOptionsHeader = RtOptionsTab.Controls.Add("MiOptionsSectionHeader", AppNameMapInfo, ControlType.TextBlock) as ITextBlock;
                    if (miOptionsHeader != null)
                    {
                        miOptionsHeader.FontSize = 22;
                        miOptionsHeader.LeftMargin = 15;
                        miOptionsHeader.TopMargin = 20;
                        miOptionsHeader.BottomMargin = 10;
                    }

                    //Create WrapPanel
                    var miOptionsPanel = RtOptionsTab.Controls.Add("MiSettingsPanel", "Mapinfo Einstellungen", ControlType.WrapPanel) as IWrapPanel;
                    if (miOptionsPanel != null)
                    {
                        miOptionsPanel.Orientation = System.Windows.Controls.Orientation.Horizontal;
                        miOptionsPanel.LeftMargin = 20;
                        miOptionsPanel.RightMargin = 20;
                        miOptionsPanel.BottomMargin = 15;

                        //Create MapInfo Settings
                        var miSettingsButton = miOptionsPanel.Controls.Add("MiSettingsButton", "Einstellungen", ControlType.Button) as IRibbonButtonControl;
                        if (miSettingsButton != null)
                        {
                            miSettingsButton.SmallIcon = GetUri("images/application/optsystemsettings_16x16.png", "MapInfo.StyleResources");
                            // The settings button runs a fixed MapBasic menu command through the
                            // host, not code from this add-in.
                            miSettingsButton.Command = CommandAdapters.ViewToContractAdapter(new SimpleCommand(x => MapInfoApplication.RunMapBasicCommand("Run Menu Command 208", true)));
                        }
                    }

                    var addInOHeader = RtOptionsTab.Controls.Add("AddInOptionsSectionHeader", MapBasicAddInName ?? AddInName, ControlType.TextBlock) as ITextBlock;
                    if (addInOHeader != null)
                    {
                        addInOHeader.FontSize = 22;
                        addInOHeader.LeftMargin = 15;
                        addInOHeader.TopMargin = 20;
                        addInOHeader.BottomMargin = 10;
                    }
                }

                #endregion Create RuntimeMap OptionsTab

                // One wrap panel holds the option buttons of every control. It is found by name or
                // created once and then cached.
                if (RtOptionsGroupControl == null)
                {
                    RtOptionsGroupControl = RtOptionsTab.Controls.FirstOrDefault(c => c.Name == "AddInOptionsSettingsPanel") as IWrapPanel;
                }

                if (RtOptionsGroupControl == null)
                {
                    RtOptionsGroupControl = RtOptionsTab.Controls.Add("AddInOptionsSettingsPanel", "", ControlType.WrapPanel) as IWrapPanel;
                    if (RtOptionsGroupControl == null)
                    {
                        return;
                    }

                    RtOptionsGroupControl.Orientation = System.Windows.Controls.Orientation.Horizontal;
                    RtOptionsGroupControl.LeftMargin = 20;
                    RtOptionsGroupControl.RightMargin = 20;
                    RtOptionsGroupControl.BottomMargin = 15;
                }

                // A button with the same UniqueName is reused, so a repeated call updates its
                // icons, visibility and command instead of adding a duplicate.
                var item = RtOptionsGroupControl.Controls.FirstOrDefault(c => c.Name == control.UniqueName) as IRibbonButtonControl;
                if (item == null)
                {
                    item = RtOptionsGroupControl.Controls.Add(control.UniqueName, control.Caption, ControlType.Button) as IRibbonButtonControl;
                }

                // When the host cannot create the button, the control is skipped without logging.
                if (item == null)
                {
                    return;
                }

                try
                {
                    item.SmallIcon = GetUri(control.SmallIconName, control.IconDll);
                }
                catch (Exception e)
                {
                    ErrorHandler.Write(e);
                }

                try
                {
                    item.LargeIcon = GetUri(control.LargeIconName, control.IconDll);
                }
                catch (Exception e)
                {
                    ErrorHandler.Write(e);
                }
                try
                {
                    if (control.Visible != null)
                    {
                        item.Visible = control.Visible ?? true;
                    }
                }
                catch (Exception e)
                {
                    ErrorHandler.Write(e);
                }

                ModifyCommandControl(item, control, false);

                item.ToolTip = (IRibbonToolTip)CreateMIToolTip(control);
                item.ContextHelpIdentifier = control.HelpId;
            }
        }

        /// <summary>
        /// Tabs are inserted first, then the controls that have no tab are routed. Context menu
        /// items, and separators whose parent name contains "Shortcut" (an ordinal, case-sensitive
        /// test), go to context menus, using the parent name as the menu id. Controls whose parent
        /// is the backstage option tab become option buttons. All other controls are not handled in
        /// this method.
        /// </summary>
        private void CreateRibbonTabs(Ribbon ribbonXml)
        {
            if (ribbonXml == null)
            {
                return;
            }

            foreach (var tab in ribbonXml.Tabs)
            {
                InsertRibbonTab(tab);
            }

            foreach (var control in ribbonXml.Controls)
            {
                if (control.Type == Control.TypeEnum.ContextMenuItem || (control.Type == Control.TypeEnum.ContextMenuSeparator && control.ParentControlName.Contains(ContextMenuSeparatorParent)))
                {
                    CreateContextMenus(control, control.ParentControlName, null);
                    continue;
                }
                if (control.ParentControlName.IsEqual(BackStageOptionTabName, true))
                {
                    CreateBackStageTabs(control, null);
                }
            }
        }

        /// <summary>
        /// Searches the host ribbon mirror. A tab matches either the plain name or the name
        /// GetUniqueName builds for it. The result is null when nothing matches.
        /// </summary>
        public Tab GetRibbonTab(string tabname, string app)
        {
            return MapinfoRibbon.Tabs?.FirstOrDefault(t => t.Name.IsEqual(tabname, true)||t.Name.IsEqual(GetUniqueName(tabname, app), true));
        }

        /// <summary>
        /// Same match as GetRibbonTab, but over the add-in's own loaded XML tabs.
        /// </summary>
        public Tab GetApplicationRibbonTab(string tabname, string app)
        {
            return ApplicationRibbon.Tabs?.FirstOrDefault(t => t.Name.IsEqual(tabname, true) || t.Name.IsEqual(GetUniqueName(tabname, app), true));
        }

        /// <summary>
        /// Returns every control in ControlList whose name matches, plain or made unique with
        /// AddInName. So one insert can reach several parents.
        /// </summary>
        public List<BaseControl> GetParentControls(string name)
        {
            return ControlList.Where(c => c.Name.IsEqual(name, true) || c.Name.IsEqual(GetUniqueName(name, AddInName), true)).ToList();
        }

        /// <summary>
        /// Adds one control under each matching parent. A parent whose tab cannot be found is
        /// skipped silently; supported parents are groups and control groups.
        /// </summary>
        public void InsertRibbonControl(Control insertControl)
        {
            try
            {
                foreach (var parent in GetParentControls(insertControl.ParentControlName))
                {
                    // Tries four lookups in order: the host mirror with a "Tab" prefix, then
                    // without it, then the add-in XML with the prefix, then without it. For
                    // example, a parent with TabName "Home" first looks for the host tab
                    // "TabHome".
                    var tab = GetRibbonTab("Tab" + parent.TabName, insertControl.Application)??GetRibbonTab(parent.TabName, insertControl.Application)??GetApplicationRibbonTab("Tab" + parent.TabName, insertControl.Application)??GetApplicationRibbonTab(parent.TabName, insertControl.Application);
                    if (tab != null)
                    {
                        var group = parent as Group;
                        if (group != null)
                        {
                            var addGroup = group;

                            // The host group is resolved through the host tab of the same name.
                            // The host control is added first and the model afterwards, so the
                            // model only records what was placed.
                            var miGroup = GetMIRibbonGroup(addGroup, GetMIRibbonTab(tab.Name, null));

                            AddChildren(miGroup, new List<Control>{ insertControl });

                            // TabName takes the found tab's full name, which may carry the "Tab"
                            // prefix.
                            insertControl.TabName = tab.Name;

                            addGroup.AddChild(insertControl);
                            continue;
                        }

                        var control = parent as Control;
                        if (control != null)
                        {
                            var addControl = control;
                            // A control parent must be a host IControlGroup to take children. Any
                            // other kind is only logged in debug output.
                            var miControl = GetMIRibbonControl(addControl.Name, insertControl.Application) as IControlGroup;
                            if (miControl != null)
                            {
                                AddChildren(miControl, new List<Control>{ insertControl });

                                insertControl.TabName = tab.Name;

                                addControl.AddChild(insertControl);
                                continue;
                            }
                            ErrorHandler.WriteDebug("Control " + insertControl.Name.Highlight() + " konnte nicht dem ParentControl " + control.Name.Highlight() + " hinzugefügt werden. ParentControl ist keine IControlGroup.", "InsertRibbonControl", Gis);
                            continue;
                        }
                        ErrorHandler.WriteDebug("Control " + insertControl.Name.Highlight() + " konnte nicht dem ParentControl " + parent.Name.Highlight() + " hinzugefügt werden. Kein unterstütztes ParentControl gefunden.", "InsertRibbonControl", Gis);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure is rethrown with the control's name, and the original exception is
                // kept as InnerException.
                throw new Exception($"Error in RibbonControl {insertControl.Name.Highlight()}", ex);
            }   
        }
    }
}
