/*
 * Builds MapInfo Pro ribbon tabs, groups, controls, context menus, the map mini toolbar and
 * backstage entries from a ribbon XML definition, and can also export MapInfo's current ribbon
 * back to XML. CreateRibbons loads the definition lazily and walks backstage, tabs, context menus
 * and mini toolbar, sending every control through AddChildren and InsertControl, which either
 * insert a new MapInfo control or reconcile one that already has the same name. Commands are
 * wrapped in DelegateCommand objects whose predicates read shared context state: open tables,
 * selection base table, editable layer and front window. The MapInfoEvent_* handlers and
 * SetCommandDefaults keep that state current, and clicks surface either as CommandEvent or as
 * MapBasic subroutine calls. CleanUp reverses the build, deleting the add-in's own controls and
 * leaving foreign ones in place.
 */
using System;
using System.AddIn.Pipeline;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using MapInfo.Types;
using MapInfo.Types.Data;
using MapInfo.Types.Menu;
using CynoDor.Gis.MapInfo64.Error;
using CynoDor.Gis.MapInfo64.Serializer;
using Color = System.Windows.Media.Color;
using ColorConverter = System.Windows.Media.ColorConverter;
using Control = CynoDor.Gis.MapInfo64.Serializer.Control;
using ContextMenu = CynoDor.Gis.MapInfo64.Serializer.ContextMenu;
using HorizontalAlignment = System.Windows.HorizontalAlignment;
using Resources = CynoDor.Gis.MapInfo64.TextResources.ResourcesSDK;
using System.Windows.Controls.Primitives;

namespace CynoDor.Gis.MapInfo64
{
    /// <summary>
    /// Holds one add-in's ribbon state: the parsed definition, caches of MapInfo controls and of
    /// definition controls, and the context values the command predicates read. Most lookups take a
    /// plain name plus an application and try the prefixed form first, so AddInName, set once in
    /// the constructor, is part of every search key.
    /// </summary>
    public class RibbonBuilder
    {
        /// <summary>
        /// Value of RequiresTable that means any open table satisfies the condition instead of one
        /// table with that alias; GetDelegateCommand and AlterControlEnableByRequirements both test
        /// for it before looking up a specific alias.
        /// </summary>
        public const string AnyTable = "*";
        /// <summary>
        /// Application name marking MapInfo's own controls: GetUniqueName returns the bare name for
        /// it instead of prefixing, and SaveRibbons stamps it on every exported tab, group and
        /// control.
        /// </summary>
        public const string AppMapInfo = "MapInfo";

        /// <summary>
        /// Lazily loaded definition that CreateRibbons builds from; it is never edited by the
        /// removal methods.
        /// </summary>
        private Ribbon _Ribbon;
        /// <summary>
        /// A second, separately loaded copy of the same definition file; RemoveRibbonTab,
        /// RemoveRibbonGroup and RemoveRibbonControl call RemoveChild on it, so it tracks what is
        /// left after removals while _Ribbon stays as loaded.
        /// </summary>
        private Ribbon _applicationRibbon;
        /// <summary>
        /// Cache of every MapInfo control found on the ribbon tabs and in the listed context menus;
        /// RefreshMIControls and a RemotingException in GetMIRibbonControl set it back to null so
        /// the next access rebuilds it.
        /// </summary>
        private List<IMapInfoControl> _miControlList;
        /// <summary>
        /// Kept so RemoveBackStageTabs can remove exactly the about section that
        /// CreateBackStageTabs added.
        /// </summary>
        private IRibbonCustomControl AddinAboutSection;
        /// <summary>
        /// Last option button added to the backstage option tab; RemoveBackStageTabs needs it to
        /// call RemoveOption.
        /// </summary>
        private IRibbonButtonControl AddInOption;
        /// <summary>
        /// Cache of all definition controls, flattened from both ribbons; ClearControlList drops it
        /// so it is rebuilt on next use.
        /// </summary>
        private List<Control> _controlList;
        /// <summary>
        /// WPF text boxes and combo boxes created for TextBox and ComboBox definitions; the click
        /// handlers and GetWindowsControl find them here by Name, because the MapInfo side only
        /// holds them inside a custom control.
        /// </summary>
        private List<System.Windows.Controls.Control> WindowsControlList { get; set; } = new List<System.Windows.Controls.Control>();

        /// <summary>
        /// Raised through OnButtonClick when a command built by this class fires with a non-null
        /// parameter.
        /// </summary>
        public event CommandEventHandler CommandEvent;

        /// <summary>
        /// With no subscribers the null-conditional call does nothing, so commands fired before
        /// anyone subscribes are lost.
        /// </summary>
        protected void OnCommandEvent(CommandEventArgs e)
        {
            CommandEvent?.Invoke(this, e);
        }

        /// <summary>
        /// RibbonBuilder
        /// </summary>
        /// <param name="mbApplication">MapBasicApplication.Current Instanz</param>
        /// <param name="addInName">Beim Aufruf über den Ribbon wird der Name vergeben, der hier angegeben wird.</param>
        /// <param name="resourceFilePath">Die XML Datei mit der Definition des Ribbons. In dieser Datei werden auch die unter addInName angegebenen Namen untergeben.</param>
        public RibbonBuilder(IMapInfoPro mapInfoApplication, IMapBasicApplication mbApplication, string addInName, string resourceFilePath, string mapBasicAddInName, string resourceDefaultNameSpace = null, FrameworkElement aboutUserControl = null, string xmlVersion = "2.0")
        {
            MapInfoApplication = mapInfoApplication;
            MapBasicApplication = mbApplication;
            // An empty or null addInName falls back to the MapBasic add-in name; for example ("",
            // …, "Tools") gives AddInName "Tools", so the about section becomes
            // "ToolsAddInSection" and unique names are prefixed with "Tools".
            AddInName = !string.IsNullOrEmpty(addInName) ? addInName : mapBasicAddInName;
            MapBasicAddInName = mapBasicAddInName;
            ResourceFilePath = resourceFilePath;
            ResourceDefaultNameSpace = resourceDefaultNameSpace;
            AboutUserControl = aboutUserControl;
            // Must be assigned before the next line, because reading Ribbon chooses the loader
            // from XmlVersion.
            XmlVersion = xmlVersion;
            // Reading Ribbon here loads the definition file inside the constructor, so a missing
            // or unreadable file fails construction; without ApplicationInfo in the file a fresh
            // empty instance is used.
            AppInfo = Ribbon.ApplicationInfo ?? new global::CynoDor.Gis.MapInfo64.SerializerV2.CynoDor.Gis.MapInfo64.Serializer.ApplicationInfo();
        }

        /// <summary>
        /// "1.0" selects the older SerializerV1 loader, whose result is wrapped in a Ribbon; any
        /// other value, including the default "2.0", uses Ribbon.Load directly.
        /// </summary>
        public string XmlVersion { get; set; }

        private IMapInfoPro MapInfoApplication { get; set; }

        private IMapBasicApplication MapBasicApplication { get; set; }

        private string AddInName { get; set; }

        private string MapBasicAddInName { get; set; }

        private string ResourceFilePath { get; set; }

        private string ResourceFileParentPath
        {
            // Treats the file path as a directory entry, so Parent is the folder holding the file:
            // C:\a\b\ribbon.xml gives C:\a\b; at a drive root Parent is null and the property
            // returns null.
            get { return new DirectoryInfo(ResourceFilePath).Parent?.FullName; }
        }

        private string ResourceDefaultNameSpace { get; set; }

        private FrameworkElement AboutUserControl { get; set; }

        private Ribbon Ribbon
        {
            get
            {
                // Loaded on first access and kept for the lifetime of the builder; later edits to
                // the file are not seen.
                if (_Ribbon == null)
                    _Ribbon = XmlVersion == "1.0"
                        ? new Ribbon(SerializerV1.Ribbon.Load(ResourceFilePath, ResourceDefaultNameSpace))
                        : Ribbon.Load(ResourceFilePath, ResourceDefaultNameSpace);
                return _Ribbon;
            }
        }

        public Ribbon ApplicationRibbon
        {
            get
            {
                // Same loading rule as Ribbon but a separate object graph, so changes to one copy
                // do not show in the other.
                if (_applicationRibbon == null)
                    _applicationRibbon = XmlVersion == "1.0"
                        ? new Ribbon(SerializerV1.Ribbon.Load(ResourceFilePath, ResourceDefaultNameSpace))
                        : Ribbon.Load(ResourceFilePath, ResourceDefaultNameSpace);
                return _applicationRibbon;
            }
        }

        private IEnumerable<IMapInfoControl> MiControlList
        {
            // Built on first use by scanning MapInfo's ribbon and context menus, which can be
            // slow; the result is reused until reset.
            get { return _miControlList ?? (_miControlList = GetMIControls()); }
        }

        private string AboutSectionName
        {
            // Name under which the about section is added to the backstage about tab.
            get { return AddInName + "AddInSection"; }
        }

        private string OptionGroupName
        {
            // Group name for this add-in's entries on the backstage option tab;
            // RemoveBackStageTabs finds the group by this exact name.
            get { return AddInName + "OptionGroup"; }
        }

        private List<Control> ControlList
        {
            // Flattened list of definition controls from Ribbon and ApplicationRibbon, built once
            // and reused by the enable and cursor methods.
            get { return _controlList ?? (_controlList = GetControls()); }
        }

        /// <summary>
        /// Wichtiges Objekt, das als Einstiegsort für verschiedene Ereignisse relevant ist
        /// </summary>
        private MapInfoGis Gis
        {
            // Created on first use around MapInfoApplication; used for table, selection and window
            // queries in the requirement checks.
            get { return _gis ?? (_gis = new MapInfoGis(MapInfoApplication)); }
        }

        /// <summary>
        /// True mit einer Selektion
        /// </summary>
        private bool HasSelection
        {
            // A selection counts only while SelectionBaseTable is set;
            // MapInfoEvent_SelectionChanged sets it to null when the row count is zero.
            get { return !string.IsNullOrEmpty(SelectionBaseTable); }
        }

        /// <summary>
        /// True, wenn die Basistabelle der Selektion der editierbare Layer ist.
        /// </summary>
        private bool SelectionEditable
        {
            get
            {
                // Requires both a selection and an editable layer whose name equals the
                // selection's base table.
                return HasSelection && EditableLayer.IsEqual(SelectionBaseTable);
            }
        }

        /// <summary>
        /// True, wenn ein editierbarer Layer vorhanden ist.
        /// </summary>
        private bool HasEditableLayer
        {
            get
            {
                // Set from layer updates and front-window changes; closing the editable table
                // clears it.
                return !string.IsNullOrEmpty(EditableLayer);
            }
        }

        /// <summary>
        /// Selektionstabelle.
        /// </summary>
        private string SelectionBaseTable { get; set; }

        /// <summary>
        /// Editierter Layer.
        /// </summary>
        private string EditableLayer { get; set; }

        /// <summary>
        /// Zuletzt aktivierte Standardfenster.
        /// </summary>
        private WindowType? FrontWindowType { get; set; }

        /// <summary>
        /// Id des zuletzt aktivierten Standardfensters.
        /// </summary>
        private int? FrontWindowId { get; set; }

        /// <summary>
        /// Umwandeln Ribbon in die in der Serializer Klasse
        /// </summary>
        public void CreateRibbons()
        {
            // PrepareCommandDefaults records an existing selection before building, and
            // SetCommandDefaults at the end reads front window, selection and open tables, so the
            // predicates attached during the build see current state from the start.
            PrepareCommandDefaults();
            // First access to Ribbon loads the definition if the constructor has not already done
            // so.
            var ribbonXml = Ribbon;

            // Backstage first, then tabs, context menus and mini toolbar; each step reads the same
            // loaded definition.
            CreateBackStageTabs(ribbonXml);
            CreateRibbonTabs(ribbonXml);
            CreateContextMenus(ribbonXml);
            CreateMiniToolbars(ribbonXml);

            SetCommandDefaults();
        }
        /// <summary>
        /// Backing field for Gis, created lazily.
        /// </summary>
        private MapInfoGis _gis;
        /// <summary>
        /// Backing field for ResourceReader, created lazily in SaveRibbons' export path.
        /// </summary>
        private ResourceReader _resourceReader;

        /// <summary>
        /// Cursor name in the definition that GetCursor replaces with the current ToleranceCursor
        /// value, and that UpdateToleranceCursor searches for.
        /// </summary>
        private const string ToleranceCursorString = "tolerancecursor";

        /// <summary>
        /// Umwandeln MiniToolbar in die in der Serializer Klasse
        /// </summary>
        private void CreateMiniToolbars(Ribbon ribbonXml)
        {
            // A null definition falls back to the loaded Ribbon; the same pattern appears in each
            // Create and Remove helper.
            if (ribbonXml.IsNull())
            {
                ribbonXml = Ribbon;
            }

            // Nothing is added when the definition has no mini toolbar.
            if (ribbonXml.MapMiniToolBar.IsNotNull()) // es soll immer nur eins geben.
            {
                CreateMiniToolbars(null, ribbonXml);
            }
        }

        /// <summary>
        /// Umwandeln MiniToolbar aus der MapInfoRibbon Datei in eine völlig neue MiniToolbar.
        /// </summary>
        public void CreateMiniToolbars(Control control, Ribbon ribbonXml)
        {
            // A single control from the caller takes precedence over the definition's mini
            // toolbar; with neither, the list stays empty and AddChildren returns without doing
            // anything.
            var children = new List<Control>();
            if (control != null)
            {
                children.Add(control);
            }
            else if (ribbonXml.MapMiniToolBar.IsNotNull()) // es soll immer nur eins geben.
            {
                children = ribbonXml.MapMiniToolBar.Controls;
            }

            // MapInfo's map mini toolbar is treated as a control group so the shared AddChildren
            // insert-or-reconcile logic applies.
            AddChildren((IControlGroup)MapInfoApplication.ContextMenus.MapMiniToolBar, children);
        }

        /// <summary>
        /// Umwandeln ContextMenus in die in der Serializer Klasse
        /// </summary>
        private void CreateContextMenus(Ribbon ribbonXml)
        {
            if (ribbonXml.IsNull())
            {
                ribbonXml = Ribbon;
            }

            // Each context menu entry in the definition is applied to the MapInfo menu whose
            // ContextMenuId has the same name.
            if (ribbonXml.ContextMenus.IsNotNull())
            {
                foreach (var menu in ribbonXml.ContextMenus)
                {
                    CreateContextMenus(null, menu.Name, menu);
                }
            }
        }

        /// <summary>
        /// Umwandeln ContextMenu aus der MapInfoRibbon Datei in eine völlig neue ContextMenu.
        /// </summary>
        public void CreateContextMenus(Control control, string parentscontext, ContextMenu menuXml)
        {
            // Two modes: with menuXml null the single control is added to the menu named by
            // parentscontext; otherwise the whole menu definition is applied and control is
            // ignored.
            var children = new List<Control>();
            if (menuXml.IsNull())
            {
                children.Add(control);
            }

            // Enum.Parse is case-sensitive and throws ArgumentException for a name that is not a
            // ContextMenuId member; for example "Map" resolves to ContextMenuId.Map.
            var contextMenuEnum = menuXml.IsNull() ? (ContextMenuId)Enum.Parse(typeof(ContextMenuId), parentscontext) : (ContextMenuId)Enum.Parse(typeof(ContextMenuId), menuXml.Name);
            var miContextMenu = MapInfoApplication.ContextMenus.GetContextMenu(contextMenuEnum);

            // If MapInfo returns no menu for that id, nothing is added.
            if (miContextMenu.IsNotNull())
            {
                AddChildren((IControlGroup)miContextMenu, menuXml.IsNull() ? children : menuXml.Controls);
            }
        }

        /// <summary>
        /// Umwandeln  Backstage 
        /// </summary>
        private void CreateBackStageTabs(Ribbon ribbonXml)
        {
            if (ribbonXml.IsNull())
            {
                ribbonXml = Ribbon;
            }

            // The about section is only created when an about control was passed to the
            // constructor.
            if (AboutUserControl.IsNotNull())
            {
                var itm = MapInfoApplication.BackStage.GetBackStageTab(BackStageTabs.BackStageTabAbout);
                // The "as" cast leaves AddinAboutSection null if MapInfo returns something other
                // than a custom control, and the content step below is then skipped.
                AddinAboutSection = itm.Controls.Add(AboutSectionName, AddInName, ControlType.CustomControl) as IRibbonCustomControl;
                if (AddinAboutSection != null)
                {
                    // The WPF element is converted with
                    // FrameworkElementAdapters.ViewToContractAdapter and wrapped in
                    // NativeHandleContractInsulator so it can be hosted across the add-in
                    // boundary.
                    AddinAboutSection.SetContent(new NativeHandleContractInsulator(FrameworkElementAdapters.ViewToContractAdapter(AboutUserControl)));
                }
            }
            
            // The option tab is fetched once and handed to every option control, so all of them
            // land in the same tab.
            var tab = MapInfoApplication.BackStage.GetBackStageOptionTab();

            if (ribbonXml.BackStageOptionTab.IsNotNull())
            {
                // Each control listed under BackStageOptionTab becomes one button in this add-in's
                // option group.
                foreach (var ctrl in ribbonXml.BackStageOptionTab.Controls)
                {
                    CreateBackStageTabs(ctrl, tab);
                }
            }
        }


        public void CreateBackStageTabs(Control control, IBackStageOptionTab optTab)
        {
            // A null tab is fetched again from MapInfo, so public callers may omit it.
            var tab = optTab ?? MapInfoApplication.BackStage.GetBackStageOptionTab();

            if (control.IsNotNull())
            {
                // Every option goes into OptionGroupName and is owned by MapBasicAddInName, or
                // AddInName when that is null; each call overwrites AddInOption, so only the last
                // option added is kept for RemoveOption.
                AddInOption = (IRibbonButtonControl)tab.AddOption(OptionGroupName, control.UniqueName, control.Caption, MapBasicAddInName ?? AddInName, ControlType.Button);

                // Small and large icons are set in separate try blocks so a bad icon only logs an
                // error and the command and tooltip are still applied.
                try
                {
                    AddInOption.SmallIcon = GetUri(control.SmallIconName, control.IconDLL);
                }
                catch (Exception ex)
                {
                    ErrorHandler.Write(ex);
                }

                try
                {
                    AddInOption.LargeIcon = GetUri(control.LargeIconName, control.IconDLL);
                }
                catch (Exception ex)
                {
                    ErrorHandler.Write(ex);
                }

                // Attaches the command before the tooltip, using the same rules as ribbon buttons.
                ModifyCommandControl(AddInOption, control);

                AddInOption.ToolTip = CreateMIToolTip(control);
                AddInOption.ContextHelpIdentifier = control.HelpId;
            }
        }

        /// <summary>
        /// Umwandeln Tabs in die in der Serializer Klasse
        /// </summary>
        private void CreateRibbonTabs(Ribbon ribbonXml)
        {
            if (ribbonXml.IsNull())
            {
                ribbonXml = Ribbon;
            }

            // Tabs are applied in definition order, and each later tab's index is clamped against
            // the tab count at that moment.
            foreach (var ribTab in ribbonXml.Tabs)
            {
                InsertRibbonTab(ribTab);
            }
        }

        /// <summary>
        /// Umwandeln Tab aus der MapInfoRibbon Datei in einen neuen Tab.
        /// </summary>
        public void InsertRibbonTab(Tab ribTab)
        {
            try
            {
                // Looks up the tab by the add-in-prefixed name first, then by the plain name, so a
                // definition can target MapInfo's built-in tabs.
                IRibbonTab miTab = GetMIRibbonTab(ribTab.UniqueName);
                if (miTab.IsNotNull())
                {
                    // Only a non-empty new caption replaces an existing non-null caption; the
                    // comparison is case-sensitive, so "Tools" against "TOOLS" still assigns
                    // "TOOLS".
                    if (miTab.Caption != null && miTab.Caption != ribTab.Caption && !string.IsNullOrEmpty(ribTab.Caption))
                    {
                        miTab.Caption = ribTab.Caption?.ToUpper();
                    }

                    // Visibility is reconciled even for foreign tabs, which lets a definition hide
                    // a built-in tab.
                    if (miTab.Visible != ribTab.Visible)
                    {
                        miTab.Visible = ribTab.Visible;
                    }
                }
                else
                {
                    // GetIndex clamps to the current count: Index 99 with 10 tabs inserts at 10,
                    // the end.
                    int index = GetIndex(ribTab.Index, MapInfoApplication.Ribbon.Tabs.Count);
                    // New tab captions are upper-cased, matching the rule used when reconciling
                    // existing tabs.
                    miTab = MapInfoApplication.Ribbon.Tabs.Insert(index, ribTab.UniqueName, ribTab.Caption?.ToUpper());
                    miTab.KeyTip = ribTab.KeyTip;
                    miTab.Visible = ribTab.Visible;
                    miTab.ToolTip = CreateMIToolTip(ribTab);
                }

                // Gruppen auf dem Tab erstellen
                if (ribTab.Groups != null)
                {
                    // Groups are processed for both new and existing tabs, so a definition can add
                    // groups to built-in tabs.
                    foreach (var ribGroup in ribTab.Groups)
                    {
                        InsertRibbonGroup(ribGroup, miTab);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure in the tab or its groups is rethrown with the tab name, and
                // InsertRibbonGroup adds the group name as the inner layer, so the message chain
                // shows tab and group.
                throw new Exception("Error in RibbonTab " + ribTab.Name.Highlight(), ex);
            }
        }

        /// <summary>
        /// Umwandeln Gruppe aus der MapInfoRibbon Datei in eine neue Gruppe.
        /// </summary>
        public void InsertRibbonGroup(Group ribGroup, IRibbonTab miTab)
        {
            try
            {
                // A null tab is skipped silently rather than reported.
                if (miTab.IsNull())
                {
                    return;
                }

                // Nun eine bestimmte Gruppe
                IRibbonControlGroup miGroup = miTab.Groups.FirstOrDefault(t => t.Name.IsEqual(ribGroup.UniqueName));
                // Existing group: only a non-empty, different caption and a changed Visible are
                // applied; key tip, tooltip and icon are left as MapInfo has them.
                if (miGroup.IsNotNull())
                {
                    if (miGroup.Caption != ribGroup.Caption && !string.IsNullOrEmpty(ribGroup.Caption))
                    {
                        miGroup.Caption = ribGroup.Caption;
                    }

                    if (miGroup.Visible != ribGroup.Visible)
                    {
                        miGroup.Visible = ribGroup.Visible;
                    }
                }
                else
                {
                    // Same clamping as for tabs: Index beyond the group count appends the group at
                    // the end.
                    int index = GetIndex(ribGroup.Index, miTab.Groups.Count);
                    miGroup = miTab.Groups.Insert(index, ribGroup.UniqueName, ribGroup.Caption);
                    miGroup.KeyTip = ribGroup.KeyTip;
                    miGroup.Visible = ribGroup.Visible;
                    miGroup.ToolTip = CreateMIToolTip(ribGroup);
                    // Hides the launcher arrow at the group's corner for new groups.
                    miGroup.IsLauncherVisible = false; // zeigt einen Pfeil für das Fenstermanagment an

                    try
                    {
                        // The collapsed image comes only from SmallIconName; a failure is logged
                        // and the group is still created.
                        if (!string.IsNullOrEmpty(ribGroup.SmallIconName))
                        {
                            miGroup.CollapsedImage = GetUri(ribGroup.SmallIconName, ribGroup.IconDLL);
                        }
                    }
                    catch (Exception ex)
                    {
                        ErrorHandler.Write(ex);
                    }
                }

                // (Unter)Controls der Gruppe erstellen / ändern
                if (ribGroup.Controls != null)
                {
                    // Controls are added or reconciled for new and existing groups alike.
                    AddChildren((IControlGroup)miGroup, ribGroup.Controls);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error in RibbonGroup " + ribGroup.Name.Highlight(), ex);
            }
        }

        /// <summary>
        /// Umwandeln Control aus der Szenarien MapInfoRibbon Datei in ein neues Control.
        /// </summary>
        public int InsertControl(IMapInfoControlCollection controls, Control control)
        {
            // Returns the command id of a button, menu item or check box, the ToolButtonId of a
            // tool button, and 0 for other types or when an exception occurs before a value is
            // set.
            int cmdId = 0;

            try
            {
                // Control einfügen
                IMapInfoControl miCtrl = GetInsertControl(controls, control);
                // es darf nur das enabled sein was nicht auf false steht
                miCtrl.Enabled = (control.RequireFlags != Control.RequireFlagsEnum.None) || control.Enabled;
                miCtrl.Visible = control.Visible;

                // Menu items get a plain mouse-placed tooltip, separators get none, and every
                // other type gets the full tooltip with header, text and disabled text.
                switch (control.Type)
                {
                    case Control.TypeEnum.RibbonMenuItem:
                    case Control.TypeEnum.ContextMenuItem:
                        miCtrl.ToolTip = CreateSimpleToolTip(control);
                        break;
                    case Control.TypeEnum.RibbonSeparator:
                    case Control.TypeEnum.ContextMenuSeparator:
                    case Control.TypeEnum.MenuItemSeparator:
                    case Control.TypeEnum.BackStageSeparator:

                        // none of this
                        break;
                    default:
                        miCtrl.ToolTip = CreateMIToolTip(control);
                        break;
                }

                // Help zuweisen
                if (control.HelpId > 0)
                {
                    miCtrl.ContextHelpIdentifier = control.HelpId;
                }

                // Steuerelement formatieren
                switch (miCtrl.ControlType)
                {
                    // Formatting follows the type MapInfo reports for the created control, not the
                    // definition type; a definition TextBox or ComboBox is inserted as
                    // CustomControl and therefore falls into the empty CustomControl case.
                    case ControlType.Button:
                        cmdId = ModifyButton(miCtrl as IRibbonButtonControl, control);
                        break;
                    case ControlType.RibbonMenuItem:
                        cmdId = ModifyRibbonMenuButton(miCtrl as IRibbonMenuItemControl, control);
                        break;
                    case ControlType.ToolButton:
                        cmdId = ModifyToolButton(miCtrl as IRibbonToolButtonControl, control);
                        break;
                    // Split and drop-down buttons first get command and icon, then
                    // ModifyContainerButton wraps their children in a DropDownMenuGroup before the
                    // children are added below.
                    case ControlType.SplitButton:
                        ModifySplitButton((IRibbonSplitControl)miCtrl, control);
                        ModifyContainerButton(miCtrl as IControlGroup, control);
                        break;
                    case ControlType.DropDownButton:
                        ModifyDropDownButton((IRibbonDropDownControl)miCtrl, control);
                        ModifyContainerButton(miCtrl as IControlGroup, control);
                        break;
                    case ControlType.StackPanel:
                        ModifyStackPanel((IStackPanel)miCtrl, control);
                        break;
                    case ControlType.DropDownMenuGroup:
                        break;
                    case ControlType.ContextMenuItem:
                        ModifyContextMenuItem((IContextMenuMenuItem)miCtrl, control);
                        break;
                    case ControlType.RibbonSeparator:
                        break;
                    case ControlType.ContextMenuSeparator:
                        break;
                    case ControlType.MenuItemSeparator:
                        break;
                    case ControlType.GalleryControl:
                        (miCtrl as IRibbonGalleryControl)?.AddFilter(""); // Es soll immer ein Filter vorhanden sein
                        break;
                    // Each gallery group joins filter index 0, the empty filter that every gallery
                    // control receives in the case above.
                    case ControlType.GalleryGroup:
                        (miCtrl as IRibbonGalleryGroup)?.FilterIndex.Add(0);
                        break;
                    case ControlType.CheckBox:
                        cmdId = ModifyCheckBox(miCtrl as IRibbonCheckBox, control);
                        break;
                    case ControlType.CustomControl:
                        break;
                    case ControlType.TextBlock:
                        break;
                    case ControlType.Image:
                        break;
                    case ControlType.BackStageTabItem:
                        break;
                    case ControlType.BackStageButton:
                        break;
                    case ControlType.BackStageTabSection:
                        break;
                    case ControlType.BackStageSeparator:
                        break;
                }

                // und Children
                if (miCtrl is IRibbonGalleryControl)
                {
                    // Gallery children go into MenuItems rather than Controls; for other types the
                    // "as" cast yields null when the control is not a group, and AddChildren then
                    // returns 0 without adding anything.
                    AddChildren(miCtrl as IRibbonGalleryControl, control.Controls);
                }
                else
                {
                    AddChildren(miCtrl as IControlGroup, control.Controls);
                }
            }
            catch (Exception ex)
            {
                // Errors are shown to the user instead of rethrown, so one bad control does not
                // stop its siblings from being processed.
                ErrorHandler.Show(ex);
            }

            return cmdId;
        }

        /// <summary>
        /// Füge Unterelemente auf der passende Control Collection hinzu.
        /// </summary>
        public int AddChildren(IControlGroup miParent, List<Control> children)
        {
            // Returns 0 without work for a null parent or a null or empty child list.
            if (miParent != null && children != null && children.Count > 0)
            {
                return AddChildren(miParent.Controls, children);
            }
            return 0;
        }

        /// <summary>
        /// Gallery variant: children are added to the gallery's MenuItems collection.
        /// </summary>
        private int AddChildren(IRibbonGalleryControl miParent, List<Control> children)
        {
            if (miParent != null && children != null && children.Count > 0)
            {
                return AddChildren(miParent.MenuItems, children);
            }
            return 0;
        }

        /// <summary>
        /// Single-control entry point; a control with an empty unique name is skipped and 0
        /// returned.
        /// </summary>
        public int AddChildren(IMapInfoControl miParent, Control ctrl)
        {
            if (miParent != null && ctrl != null)
            {
                if (ctrl.UniqueName.IsEmpty())
                {
                    return 0;
                }
                // The control is wrapped in a one-element list so the shared collection logic
                // applies.
                var childrenList = new List<Control>{ctrl};
                return AddChildren(miParent as IControlGroup, childrenList);
            }
            return 0;
        }

        /// <summary>
        /// Unterelemente erstellen / ändern
        /// </summary>
        public int AddChildren(IMapInfoControlCollection miParentCollection, List<Control> children)
        {
            // Holds the result of the last child that was inserted or recursed into; the method
            // returns it, so callers see one id, not one per child.
            int cmdId = 0;
            if (miParentCollection != null && children != null && children.Count > 0)
            {
                // When the MapInfo collection starts with a DropDownMenuGroup and the incoming
                // children are not groups themselves, they are redirected into that group: adding
                // two buttons to a split button whose collection is [DropDownMenuGroup] puts them
                // in the group's Controls.
                if (miParentCollection.FirstOrDefault()?.ControlType == ControlType.DropDownMenuGroup)
                {
                    if (children.FirstOrDefault()?.Type != Control.TypeEnum.DropDownMenuGroup)
                    {
                        var miDropDown = miParentCollection.FirstOrDefault();
                        if (miDropDown != null)
                        {
                            return AddChildren(miDropDown as IControlGroup, children);
                        }
                    }
                }

                foreach (var child in children)
                {
                    // Definition DropDownMenuGroup and WrapPanel entries are matched by plain
                    // Name; when found, their children are merged into the existing container and
                    // the container itself is not reinserted.
                    if (child.Type == Control.TypeEnum.DropDownMenuGroup)
                    {
                        var foundDropDownItem = miParentCollection.FirstOrDefault(c => c.Name.IsEqual(child.Name));
                        if (foundDropDownItem != null)
                        {
                            AddChildren(foundDropDownItem as IControlGroup, child.Controls);
                            continue;
                        }
                    }

                    if (child.Type == Control.TypeEnum.WrapPanel)
                    {
                        var foundWrapPanel = miParentCollection.FirstOrDefault(c => c.Name.IsEqual(child.Name));
                        if (foundWrapPanel != null)
                        {
                            AddChildren(foundWrapPanel as IControlGroup, child.Controls);
                            continue;
                        }
                    }

                    // für den Fall das kein Application gesetzt ist wird der hier übernommen.
                    if (string.IsNullOrEmpty(child.Application))
                    {
                        // The default is written into the definition object, and
                        // RemoveRibbonControl later deletes only controls whose Application equals
                        // AddInName, so this assignment decides ownership at cleanup.
                        child.Application = AddInName;
                    }
                    // Ein leerer UniqueName deutet auf einen Separator hin
                    if (child.UniqueName.IsEmpty())
                    {
                        // Returns at once, so children after an entry with an empty unique name
                        // are not processed in this call.
                        return 0;
                    }

                    // Existing MapInfo controls are matched by the definition's UniqueName.
                    var miChild = miParentCollection.FirstOrDefault(c => c.Name.IsEqual(child.UniqueName));
                    if (miChild == null)
                    {
                        // Steuerelement einfügen
                        cmdId = InsertControl(miParentCollection, child);
                    }
                    else
                    {
                        // Without ModifyExistingControl the existing control keeps its properties
                        // and a separator is appended to the definition's child list, which the
                        // AddChildren call below then creates; a null child list gets nothing.
                        if (!child.ModifyExistingControl)
                        {
                            // fügt ein Trennzeichen hinzu.
                            child.Controls?.Add(Controls.GetSeparator());
                        }
                        else
                        {
                            // Abgleich
                            ModifyControl(miChild, child);
                        }

                        // Visible definitions continue into their children; hidden ones skip the
                        // children and switch the existing MapInfo control to hidden.
                        if (child.Visible)
                        {
                            // Steuerelement nachbearbeiten
                            cmdId = AddChildren(miChild as IControlGroup, child.Controls);
                        }
                        else
                        {
                            // auf jedenfall immer auf unsichtbar schalten
                            miChild.Visible = child.Visible;
                        }
                    }
                }
            }
            // 0 when nothing was processed.
            return cmdId;
        }

        /// <summary>
        /// Fügt automatisch einen DropDownMenuGroup hinzu.
        /// </summary>
        private void ModifyContainerButton(IControlGroup miCtrl, Control control)
        {
            // A container without children is left as is.
            if (control.Controls == null)
            {
                return;
            }

            // Wraps all children in one generated group unless one is already present: a split
            // button with children [A, B] ends up with Controls [group{A, B}].
            if (control.Controls.FirstOrDefault(c => c.Type == Control.TypeEnum.DropDownMenuGroup) == null)
            {
                if (control.Controls.Count > 0)
                {
                    var parent = CreateDropDownMenuGroup(control.Controls);
                    control.Controls = new List<Control> { parent };
                }
            }
        }

        /// <summary>
        /// Builds a DropDownMenuGroup named "c" followed by the 32 hex digits of a new GUID, so
        /// each call gives a fresh name, with Index 1, empty caption, enabled and visible.
        /// </summary>
        public Control CreateDropDownMenuGroup(List<Control> controls)
        {
            return new Control()
            {
                Type = Control.TypeEnum.DropDownMenuGroup,
                Name = "c" + Guid.NewGuid().ToString().Replace("-", ""),
                Index = 1,
                Controls = controls,
                Caption = string.Empty,
                Enabled = true,
                Visible = true
            };
        }

        private IMapInfoControl GetInsertControl(IMapInfoControlCollection controls, Control control)
        {
            // The index is clamped to the collection size before insertion.
            int index = GetIndex(control.Index,
                                 controls.Count);

            // A definition without a Name cannot be inserted; the exception names the caption and
            // type so the faulty entry can be found.
            if (string.IsNullOrEmpty(control.Name))
            {
                throw new Exception("Steuerelement mit der Beschriftung " +
                                    control.Caption.Highlight() + " vom Typ " +
                                    control.Type.ToString().Highlight() + " hat keinen Namen.");
            }

            // Each definition type maps to the MapInfo ControlType of the same name, except
            // TextBox and ComboBox, which are built as WPF content inside a CustomControl.
            switch (control.Type)
            {
                case Control.TypeEnum.Button:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.Button);

                case Control.TypeEnum.ToolButton:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ToolButton);

                case Control.TypeEnum.RibbonButtonPanel:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.RibbonButtonPanel);

                case Control.TypeEnum.RibbonSeparator:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.RibbonSeparator);

                case Control.TypeEnum.ContextMenuItem:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ContextMenuItem);

                // Context menu separators are inserted without a caption.
                case Control.TypeEnum.ContextMenuSeparator:
                    return controls.Insert(index, control.UniqueName, null, ControlType.ContextMenuSeparator);

                case Control.TypeEnum.MenuItemSeparator:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.MenuItemSeparator);

                case Control.TypeEnum.DropDownButton:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.DropDownButton);

                case Control.TypeEnum.RibbonMenuItem:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.RibbonMenuItem);

                case Control.TypeEnum.SplitButton:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.SplitButton);

                case Control.TypeEnum.DropDownMenuGroup:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.DropDownMenuGroup);

                case Control.TypeEnum.GalleryControl:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.GalleryControl);

                case Control.TypeEnum.GalleryItem:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.GalleryItem);

                case Control.TypeEnum.GalleryGroup:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.GalleryGroup);

                case Control.TypeEnum.CustomControl:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.CustomControl);

                case Control.TypeEnum.TextBlock:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.TextBlock);

                case Control.TypeEnum.Image:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.Image);

                case Control.TypeEnum.BackStageTabItem:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.BackStageTabItem);

                case Control.TypeEnum.BackStageButton:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.BackStageButton);

                case Control.TypeEnum.BackStageTabSection:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.BackStageTabSection);

                case Control.TypeEnum.BackStageSeparator:
                    return controls.Insert(index, control.UniqueName, control.Caption,
                                           ControlType.BackStageSeparator);

                case Control.TypeEnum.StackPanel:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.StackPanel);

                case Control.TypeEnum.WrapPanel:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.WrapPanel);

                case Control.TypeEnum.CheckBox:
                    return controls.Insert(index, control.UniqueName, control.Caption, ControlType.CheckBox);

                // Default width 100; when Calling is set, 24 pixels are left for the button: Width
                // 0 with Calling gives a text box of 76.
                case Control.TypeEnum.TextBox:
                    var controlWidth = control.Width > 0 ? control.Width : 100;
                    var stackpanelText = GetControlStackPanel(control);
                    var stackpanelTextHorizontal = new StackPanel()
                    {
                        Orientation = Orientation.Horizontal,
                        Margin = new Thickness(5, 0, 5, 0)
                    };

                    // The text box is named with the unique name so the handlers can find it again
                    // in WindowsControlList.
                    var txtBox = new TextBox()
                    {
                        Name = control.UniqueName,
                        Text = control.Text,
                        Width = !string.IsNullOrEmpty(control.Calling) ? controlWidth - 24 : controlWidth,
                        Margin = new Thickness(0)
                    };

                    stackpanelTextHorizontal.Children.Add(txtBox);

                    // If Calling isn't null, then a Button will be inserted.
                    if (!string.IsNullOrEmpty(control.Calling) && !string.IsNullOrEmpty(control.SmallIconName))
                    {
                        // The button's Tag holds text box name, calling and parameters in that
                        // order, which TextBoxButton_Click reads by position; the button is only
                        // added when an icon is also given.
                        var txtBoxButton = new Button()
                        {
                            Tag = new List<string> { txtBox.Name, 
                                control.Calling, 
                                control.CallingParameters },
                            Content = new Image()
                            {
                                Source = new BitmapImage(GetUri(control.SmallIconName, control.IconDLL))
                            },
                            Margin = new Thickness(0),
                            Height = txtBox.Height,
                            BorderThickness = new Thickness(0),
                            Background = Brushes.Transparent
                        };
                        // Clicking the button calls the MapBasic subroutine with the current text
                        // inserted for {value}.
                        txtBoxButton.Click += TextBoxButton_Click;
                        stackpanelTextHorizontal.Children.Add(txtBoxButton);
                    }

                    stackpanelText.Children.Add(stackpanelTextHorizontal);
                    // Registered so click handlers and GetWindowsControl can resolve the box by
                    // name.
                    WindowsControlList.Add(txtBox);

                    // The WPF panel is hosted in a MapInfo CustomControl; if the inserted control
                    // is not a custom control, the content is not set but the control is still
                    // returned.
                    var miCtrlTextBox = controls.Insert(index, control.UniqueName, control.Caption, ControlType.CustomControl);
                    if (miCtrlTextBox is IRibbonCustomControl)
                    {
                        (miCtrlTextBox as IRibbonCustomControl).SetContent(
                            new NativeHandleContractInsulator(
                                FrameworkElementAdapters.ViewToContractAdapter(stackpanelText)));
                    }
                    // The text box's own Tag uses a two-element layout [calling, parameters],
                    // different from the button's, and the Enter key fires the same subroutine
                    // through TxtBox_KeyUp.
                    if (!string.IsNullOrEmpty(control.Calling))
                    {
                        txtBox.Tag = new List<string> { control.Calling, control.CallingParameters };
                        txtBox.KeyUp += TxtBox_KeyUp;
                    }
                    return miCtrlTextBox;

                // Defaults are width 100 and height 26; unlike the text box, the side button
                // appears whenever Calling is set, showing an image only when SmallIconName is
                // given.
                case Control.TypeEnum.ComboBox:
                    var stackpanelCombo = GetControlStackPanel(control);
                    var stackpanelComboHorizontal = new StackPanel()
                    {
                        Orientation = Orientation.Horizontal,
                        Margin = new Thickness(5, 0, 5, 0)
                    };

                    var cmbBox = new ComboBox()
                    {
                        Name = control.UniqueName,
                        Width = control.Width > 0 ? control.Width : 100,
                        Height = control.Height > 0 ? control.Height : 26,
                        Margin = new Thickness(0)
                    };

                    stackpanelComboHorizontal.Children.Add(cmbBox);

                    // If Calling isn't null, then a Button will be inserted.
                    if (!string.IsNullOrEmpty(control.Calling))
                    {
                        var cmbBoxButton = new Button()
                        {
                            Tag = new List<string>{cmbBox.Name, 
                                control.Calling, 
                                control.CallingParameters},
                            Content = !string.IsNullOrEmpty(control.SmallIconName) ? new Image()
                            {
                                Source = new BitmapImage(GetUri(control.SmallIconName, control.IconDLL))
                            } : null,
                            Margin = new Thickness(0),
                            Height = cmbBox.Height,
                            BorderThickness = new Thickness(0),
                            Background = Brushes.Transparent
                        };
                        cmbBoxButton.Click += ComboBoxButton_Click;
                        stackpanelComboHorizontal.Children.Add(cmbBoxButton);
                    }

                    stackpanelCombo.Children.Add(stackpanelComboHorizontal);
                    // Registered so ComboBoxButton_Click and GetWindowsControl can find it by
                    // name.
                    WindowsControlList.Add(cmbBox);

                    var miCtrlCbBox = controls.Insert(index, control.UniqueName, control.Caption, ControlType.CustomControl);
                    if (miCtrlCbBox is IRibbonCustomControl)
                    {
                        (miCtrlCbBox as IRibbonCustomControl).SetContent(
                            new NativeHandleContractInsulator(
                                FrameworkElementAdapters.ViewToContractAdapter(stackpanelCombo)));
                    }
                    if (!string.IsNullOrEmpty(control.Calling))
                    {
                        // With Calling set, every selection change calls the subroutine through
                        // ComboBox_SelectionChanged.
                        cmbBox.Tag = new List<string> { control.Calling, control.CallingParameters };
                        cmbBox.SelectionChanged += ComboBox_SelectionChanged;
                    }
                    return miCtrlCbBox;

                default:
                    // Types without a case return null.
                    return null;
            }
        }

        /// <summary>
        /// Parameters are split at commas; each part equal to {value} is replaced by the text box
        /// content and the rest are passed literally: "A,{value},B" with text "42" becomes
        /// ["A","42","B"].
        /// </summary>
        private void TextBoxButton_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var elements = (List<string>)((Button)sender).Tag;
                string txtBoxName = elements[0];
                string calling = elements[1];
                string callingParameters = elements[2];

                var inputValues = new List<string>();
                // Null parameters call the subroutine with an empty argument array.
                if (callingParameters != null)
                {
                    var originalParams = callingParameters.Split(',');
                    foreach (var param in originalParams)
                    {
                        if (param.IsEqual("{value}"))
                        {
                            var controlFound =
                                WindowsControlList.FirstOrDefault(c => c.Name.IsEqual(txtBoxName));
                            // If the text box is no longer in the list, the {value} argument is
                            // omitted and the argument list gets shorter.
                            if (controlFound.IsNotNull())
                            {
                                var txtBox = (TextBox)(controlFound);
                                inputValues.Add(txtBox.Text);
                            }
                        }
                        else
                        {
                            inputValues.Add(param);
                        }
                    }
                }

                // The subroutine name is passed as given; MapBasic resolves it.
                MapBasicApplication.CallMapBasicSubroutine(calling, inputValues.ToArray());
            }
            catch (Exception ex)
            {
                // Failures only go to the console, so the user sees nothing when a call fails.
                Console.WriteLine(ex);
            }
        }

        /// <summary>
        /// Same parameter expansion as TextBoxButton_Click, using the combo box's SelectedValue;
        /// with nothing selected SelectedValue is null, ToString throws, and the exception goes to
        /// the console without a subroutine call.
        /// </summary>
        private void ComboBoxButton_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var elements = (List<string>)((Button)sender).Tag;
                string cmbBoxName = elements[0];
                string calling = elements[1];
                string callingParameters = elements[2];

                var inputValues = new List<string>();
                if (callingParameters != null)
                {
                    var originalParams = callingParameters.Split(',');
                    foreach (var param in originalParams)
                    {
                        if (param.IsEqual("{value}"))
                        {
                            var controlFound =
                                WindowsControlList.FirstOrDefault(c => c.Name.IsEqual(cmbBoxName));
                            if (controlFound.IsNotNull())
                            {
                                var cmbBox = (ComboBox)(controlFound);
                                inputValues.Add(cmbBox.SelectedValue.ToString());
                            }
                        }
                        else
                        {
                            inputValues.Add(param);
                        }
                    }
                }

                MapBasicApplication.CallMapBasicSubroutine(calling, inputValues.ToArray());
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }

        /// <summary>
        /// Outer panel with the definition's orientation and an optional caption label above or
        /// beside the input.
        /// </summary>
        private StackPanel GetControlStackPanel(Control control)
        {
            var stack = new StackPanel()
            {
                Orientation = control.Orientation == Control.OrientationEnum.Horizontal
                    ? Orientation.Horizontal
                    : Orientation.Vertical
            };

            if (!string.IsNullOrEmpty(control.Caption))
            {
                stack.Children.Add(new TextBlock()
                {
                    Text = control.Caption,
                    Margin = new Thickness(5, 0, 5, 5),
                });
            }

            return stack;
        }

        /// <summary>
        /// Parameter expansion as in the button handlers, but a null SelectedValue becomes a null
        /// argument instead of an exception.
        /// </summary>
        private void ComboBox_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            try
            {
                var cmbBox = (ComboBox)sender;
                var elements = (List<string>)cmbBox.Tag;
                string calling = elements[0];
                string callingParameters = elements[1];

                var inputValues = new List<string>();
                if (callingParameters != null)
                {
                    var originalParams = callingParameters.Split(',');
                    foreach (var param in originalParams)
                    {
                        inputValues.Add(param.IsEqual("{value}") ? cmbBox.SelectedValue?.ToString() : param);
                    }
                }

                MapBasicApplication.CallMapBasicSubroutine(calling, inputValues.ToArray());
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }

        /// <summary>
        /// Only the Return key triggers the call; other keys are ignored.
        /// </summary>
        private void TxtBox_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                var txtBox = (TextBox)sender;
                if (e.Key == Key.Return)
                {
                    var elements = (List<string>)txtBox.Tag;
                    string calling = elements[0];
                    string callingParameters = elements[1];

                    var inputValues = new List<string>();
                    if (callingParameters != null)
                    {
                        var originalParams = callingParameters.Split(',');
                        foreach (var param in originalParams)
                        {
                            // Each {value} part is replaced with the text box content at the
                            // moment Enter is released.
                            inputValues.Add(param.IsEqual("{value}") ? txtBox.Text : param);
                        }
                    }

                    MapBasicApplication.CallMapBasicSubroutine(calling, inputValues.ToArray());
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }

        /// <summary>
        /// Implementierung von Command
        /// </summary>
        private void ModifyCommandControl(ICommandControl miCtrl, Control control)
        {
            // KeyGesture and a positive CommandId are applied first; Calling or RunCommand may
            // then replace the command.
            if (!string.IsNullOrEmpty(control.KeyGesture))
            {
                miCtrl.KeyGesture = control.KeyGesture;
            }

            if (control.CommandId > 0)
            {
                miCtrl.CommandId = control.CommandId;
            }

            if (!string.IsNullOrEmpty(control.Calling))
            {
                // Versuchen in Integer umzuwandeln
                int cmdId;
                // A numeric Calling is a MapInfo command id: "102" sets CommandId 102 and no
                // delegate command is attached.
                if (int.TryParse(control.Calling, out cmdId))
                {
                    miCtrl.CommandId = cmdId;
                    return;
                }

                // Otherwise parameters are appended in parentheses: Calling "MySub" with "a,b"
                // gives "MySub(a,b)", which becomes the command parameter and later
                // CommandEventArgs.FunctionName.
                string cmd = control.Calling;
                if (!string.IsNullOrEmpty(control.CallingParameters))
                {
                    cmd += "(" + control.CallingParameters + ")";
                }

                miCtrl.Command = GetDelegateCommand(control, cmd);
                miCtrl.CommandParameter = cmd;
            }
            else if (!string.IsNullOrEmpty(control.RunCommand))
            {
                // RunCommand is marked with the "RunCommand:" prefix so the event receiver can
                // tell it from a subroutine name.
                string cmd = "RunCommand:" + control.RunCommand;

                miCtrl.Command = GetDelegateCommand(control, cmd);
                miCtrl.CommandParameter = cmd;
            }
            else if (string.IsNullOrEmpty(control.Calling) && string.IsNullOrEmpty(control.RunCommand))
            {
                // Without Calling or RunCommand the command gets a null parameter; OnButtonClick
                // returns early for null, so clicks raise no event, but the requirement predicate
                // still applies.
                miCtrl.Command = GetDelegateCommand(control, null);
            }
        }

        /// <summary>
        /// Picks the predicate by the exact combination of RequireFlags; combinations without a
        /// case fall to the default, which has none. All predicates read the shared state fields
        /// when evaluated, not when built.
        /// </summary>
        private ICommandContract GetDelegateCommand(Control control, string calling)
        {
            switch (control.RequireFlags)
            {
                case Control.RequireFlagsEnum.None:
                    return (new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick, calling)).ViewToContractAdapter();
                // Any open mappable table satisfies this flag.
                case Control.RequireFlagsEnum.Mappable:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => TableOpen.Any(t => t.IsMappable), calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Editable:
                    return (new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
                        f => HasEditableLayer, calling)).ViewToContractAdapter();
                // RequiresTable "*" accepts any open table; otherwise a table with that alias must
                // be open, e.g. "Roads" requires an open table aliased Roads.
                case Control.RequireFlagsEnum.Table:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => !control.RequiresTable.IsEqual(AnyTable) ? TableOpen.Any(t => t.Alias.IsEqual(control.RequiresTable)) 	: TableOpen.Count > 0, calling).ViewToContractAdapter();
                // A named table must be open and also be the editable layer; with "*" any open
                // table plus any editable layer suffices.
                case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Table:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => !control.RequiresTable.IsEqual(AnyTable)
                            ? TableOpen.Any(t => t.Alias.IsEqual(control.RequiresTable)) && EditableLayer.IsEqual(control.RequiresTable)
                            : TableOpen.Count > 0 && HasEditableLayer, calling).ViewToContractAdapter();
                // Named table: open and mappable; "*": any open mappable table.
                case Control.RequireFlagsEnum.Mappable | Control.RequireFlagsEnum.Table:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => !control.RequiresTable.IsEqual(AnyTable)
                            ? TableOpen.Any(t => t.Alias.IsEqual(control.RequiresTable) && t?.IsMappable == true) 
                            : TableOpen.Count > 0 && TableOpen.Any(t => t?.IsMappable == true), calling).ViewToContractAdapter();
                // Named table: open and read-only; "*": any open read-only table.
                case Control.RequireFlagsEnum.ReadOnly | Control.RequireFlagsEnum.Table:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => !control.RequiresTable.IsEqual(AnyTable)
                            ? TableOpen.Any(t => t.Alias.IsEqual(control.RequiresTable) && t.IsReadOnly)
                            : TableOpen.Count > 0 && TableOpen.Any(t => t.IsReadOnly), calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Selection:
                    // Selektion von einer Tabelle
                    return (new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
                        f => HasSelection, calling)).ViewToContractAdapter();
                // The selection's base table must be open and mappable.
                case Control.RequireFlagsEnum.Mappable | Control.RequireFlagsEnum.Selection:
                    // Selektion von einer Tabelle
                    return (new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
                        f => TableOpen.Any(t => t.IsMappable && t.Alias.IsEqual(SelectionBaseTable)), calling)).ViewToContractAdapter();
                // The selection's base table must be open and read-only.
                case Control.RequireFlagsEnum.ReadOnly | Control.RequireFlagsEnum.Selection:
                    return (new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
                        f => TableOpen.Any(t => t.IsReadOnly && t.Alias.IsEqual(SelectionBaseTable)), calling)).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection:
                    return (new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
                        f => SelectionEditable, calling)).ViewToContractAdapter();
                // Selection plus table: the selection's base table must equal RequiresTable, e.g.
                // a selection from Roads for RequiresTable "Roads".
                case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table:
                    return (new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
                        f => HasSelection && SelectionBaseTable.IsEqual(control.RequiresTable), calling)).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table:
                    return (new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,
                        f => SelectionEditable && SelectionBaseTable.IsEqual(control.RequiresTable), calling)).ViewToContractAdapter();
                // Both browser window types count as a browser front window.
                case Control.RequireFlagsEnum.FrontWindowBrowser:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Browser || FrontWindowType == WindowType.BrowseProperty, calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.FrontWindowBrowser:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => (FrontWindowType == WindowType.Browser || FrontWindowType == WindowType.BrowseProperty) && HasSelection, calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.FrontWindowBrowser:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => (FrontWindowType == WindowType.Browser || FrontWindowType == WindowType.BrowseProperty) && SelectionEditable, calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowBrowser:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => (FrontWindowType == WindowType.Browser || FrontWindowType == WindowType.BrowseProperty) && HasSelection && SelectionBaseTable.IsEqual(control.RequiresTable), calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowBrowser:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => (FrontWindowType == WindowType.Browser || FrontWindowType == WindowType.BrowseProperty) && SelectionEditable && SelectionBaseTable.IsEqual(control.RequiresTable), calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.FrontWindowLayout:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Layout, calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.FrontWindowLayout:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Layout && HasSelection, calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.FrontWindowLayout:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Layout && SelectionEditable, calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowLayout:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Layout && HasSelection && SelectionBaseTable.IsEqual(control.RequiresTable), calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowLayout:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Layout && SelectionEditable && SelectionBaseTable.IsEqual(control.RequiresTable), calling).ViewToContractAdapter();
                // With FrontWindowMap, the Mappable flag adds no test; only a map in front is
                // checked.
                case Control.RequireFlagsEnum.FrontWindowMap:
                case Control.RequireFlagsEnum.Mappable | Control.RequireFlagsEnum.FrontWindowMap:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Map, calling).ViewToContractAdapter();
                // Named table: it must be a layer of the front map, taken from
                // TableOpenInFrontMapper; "*": a map in front and any open table.
                case Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowMap:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Map
                            && (!control.RequiresTable.IsEqual(AnyTable)
                                ? TableOpenInFrontMapper.Contains(control.RequiresTable)
                                : TableOpen.Count > 0), calling).ViewToContractAdapter();
                // The editable layer must equal RequiresTable while a map is in front.
                case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowMap:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Map
                        && EditableLayer.IsEqual(control.RequiresTable),
                        calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.FrontWindowMap:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Map
                        && HasSelection,
                        calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.FrontWindowMap:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Map
                        && SelectionEditable,
                        calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowMap:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Map
                            && HasSelection
                            && SelectionBaseTable.IsEqual(control.RequiresTable),
                        calling).ViewToContractAdapter();
                case Control.RequireFlagsEnum.Editable | Control.RequireFlagsEnum.Selection | Control.RequireFlagsEnum.Table | Control.RequireFlagsEnum.FrontWindowMap:
                    return new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick,
                        f => FrontWindowType == WindowType.Map
                            && SelectionEditable
                            && SelectionBaseTable.IsEqual(control.RequiresTable),
                        calling).ViewToContractAdapter();
                // Unlisted combinations get a command without a predicate.
                default:
                    return (new DelegateCommand(CmdControlInfo.FromControl(control),
                        OnButtonClick, calling)).ViewToContractAdapter();
            }
        }

        /// <summary>
        /// Searches only the definition's tabs and groups, not context menus or mini toolbar,
        /// comparing each definition name prefixed with AddInName against the MapInfo control's
        /// name.
        /// </summary>
        public bool ContainsControl(IMapInfoControl mapInfoControl)
        {
            foreach (var tab in Ribbon.Tabs)
            {
                foreach (var group in tab.Groups)
                {
                    if (ContainsControl(group.Children, mapInfoControl))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        private bool ContainsControl(IEnumerable<IMiXml> children, IMapInfoControl mapInfoControl)
        {
            foreach (var child in children)
            {
                // A match at any depth ends the search; children are searched after the element
                // itself.
                if (GetUniqueName(child.Name, AddInName).IsEqual(mapInfoControl.Name))
                {
                    return true;
                }
                if (ContainsControl(child.Children, mapInfoControl))
                {
                    return true;
                }
            }
            return false;
        }


        /// <summary>
        /// Raises CommandEvent with the calling string as function name; a null parameter means no
        /// call was configured and nothing is raised, and errors are logged.
        /// </summary>
        private void OnButtonClick(CmdControlInfo controlInfo, object param)
        {
            try
            {
                if (param.IsNull())
                {
                    return;
                }
                OnCommandEvent(new CommandEventArgs(controlInfo, param.ToString()));
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
        }

        /// <summary>
        /// Ribbon menu items always get fixed icon file names, which overwrite the definition's
        /// icon names before being resolved through GetUri.
        /// </summary>
        private void ModifyRibbonMenuItemImageControl(IImageControl miCtrl,
                                                      Control control)
        {
            try
            {
                control.SmallIconName = "ribbonbutton_16x16.png";
                miCtrl.SmallIcon = GetUri(control.SmallIconName, control.IconDLL);
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }

            try
            {
                control.LargeIconName = "ribbonbutton_32x32.png";
                miCtrl.LargeIcon = GetUri(control.LargeIconName, control.IconDLL);
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }

            try
            {
                // IsLarge is only applied when the definition sets it; null leaves MapInfo's own
                // size.
                if (control.IsLarge != null)
                {
                    miCtrl.IsLarge = control.IsLarge.GetValueOrDefault(false);
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
        }

        private void ModifyImageControl(IImageControl miCtrl,
                                        Control control)
        {
            try
            {
                // Icons are only replaced when a name is given and resolves to a URI, so an
                // unresolved icon leaves the existing one.
                if (!string.IsNullOrEmpty(control.SmallIconName))
                {
                    var resource = GetUri(control.SmallIconName, control.IconDLL);
                    if (resource.IsNotNull())
                    {
                        miCtrl.SmallIcon = resource;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }

            try
            {
                if (!string.IsNullOrEmpty(control.LargeIconName))
                {
                    var resource = GetUri(control.LargeIconName, control.IconDLL);
                    if (resource.IsNotNull())
                    {
                        miCtrl.LargeIcon = resource;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }

            try
            {
                if (control.IsLarge != null)
                {
                    miCtrl.IsLarge = control.IsLarge.GetValueOrDefault(false);
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }

            try
            {
                // The add-in's own small controls are left-aligned: Application equal to AddInName
                // with IsLarge null or false sets HorizontalAlignment.Left; large ones and foreign
                // controls keep their alignment.
                if (control.Application.IsEqual(AddInName) && miCtrl is IMapInfoControl)
                {
                    var mapInfoCtrl = (IMapInfoControl)miCtrl;
                    if (!control.IsLarge.GetValueOrDefault(false))
                    {
                        mapInfoCtrl.HorizontalAlignment = HorizontalAlignment.Left;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
        }

        private int ModifyCheckBox(IRibbonCheckBox miCtrl, Control control)
        {
            ModifyCommandControl(miCtrl, control);
            // Returns the id MapInfo holds after the command is attached.
            return miCtrl.CommandId;

        }

        private int ModifyButton(IRibbonButtonControl miCtrl, Control control)
        {
            ModifyCommandControl(miCtrl, control);

            ModifyImageControl(miCtrl, control);

            // Toggle state is only applied when IsToggle is true, so false leaves MapInfo's
            // default.
            if (control.IsToggle)
            {
                miCtrl.IsToggle = control.IsToggle;
                miCtrl.IsSelected = control.IsSelected;
            }

            return miCtrl.CommandId;
        }

        private int ModifyRibbonMenuButton(IRibbonMenuItemControl miCtrl, Control control)
        {
            ModifyCommandControl(miCtrl, control);

            ModifyRibbonMenuItemImageControl(miCtrl, control);

            return miCtrl.CommandId;
        }

        /// <summary>
        /// Returns ToolButtonId rather than CommandId, so InsertControl reports the tool's id for
        /// tool buttons.
        /// </summary>
        private int ModifyToolButton(IRibbonToolButtonControl miCtrl, Control control)
        {
            ModifyCommandControl(miCtrl, control);

            ModifyImageControl(miCtrl, control);

            if (!string.IsNullOrEmpty(control.Cursor))
            {
                // The cursor string goes through GetCursor, which resolves the tolerance cursor
                // and appends a cursor file.
                miCtrl.Cursor = GetCursor(control.Cursor, control.CursorDLL);
            }

            miCtrl.DrawMode = control.DrawMode;
            miCtrl.BModifierKeys = control.ModifierKeys;

            return miCtrl.ToolButtonId;
        }

        /// <summary>
        /// Copies icons, draw mode, command and tooltips from the first command button found by
        /// GetFirstCommandButton onto the split button's definition, so the split button's own face
        /// acts like that child.
        /// </summary>
        private void ModifySplitButton(IRibbonSplitControl miCtrl, Control control)
        {
            var cmd = GetFirstCommandButton(control);
            if (cmd != null)
            {
                control.SmallIconName = cmd.SmallIconName;
                control.LargeIconName = cmd.LargeIconName;
                control.IconDLL = cmd.IconDLL;

                if (!string.IsNullOrEmpty(control.Cursor))
                {
                    control.Cursor = cmd.Cursor;
                    control.CursorDLL = cmd.CursorDLL;
                }

                control.DrawMode = cmd.DrawMode;
                control.CommandId = cmd.CommandId;
                control.Calling = cmd.Calling;

                control.ToolTipDescription = cmd.ToolTipDescription;
                control.ToolTipDisabledText = cmd.ToolTipDisabledText;
                control.ToolTipText = cmd.ToolTipText;

                // For a tool button the split button activates that tool by unique name through
                // OnSplitButtonClick; for a plain button it takes the copied command via
                // ModifyCommandControl.
                if (cmd.Type == Control.TypeEnum.ToolButton)
                {
                    miCtrl.Command =
                        (new DelegateCommand(CmdControlInfo.FromControl(control),
                                             OnSplitButtonClick, cmd.UniqueName))
                            .ViewToContractAdapter();
                    miCtrl.CommandParameter = cmd.UniqueName;
                }
                else
                {
                    ModifyCommandControl(miCtrl, control);
                }
            }

            // Runs with or without a command button, using whatever icon names the definition now
            // holds.
            ModifyImageControl(miCtrl, control);
        }

        private void ModifyContextMenuItem(IContextMenuMenuItem miCtrl, Control control)
        {
            ModifyCommandControl(miCtrl, control);

            ModifyImageControl(miCtrl, control);
        }

        /// <summary>
        /// The parameter is the tool's unique name; null parameters are ignored and errors logged.
        /// </summary>
        private void OnSplitButtonClick(CmdControlInfo controlInfo, object param)
        {
            try
            {
                if (param.IsNull())
                {
                    return;
                }
                ActivateTool(param.ToString());
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
        }

        /// <summary>
        /// Looks the tool up among all MapInfo controls and only activates it when it is enabled
        /// and has a positive control id.
        /// </summary>
        private void ActivateTool(string controlName)
        {
            if (string.IsNullOrEmpty(controlName))
            {
                return;
            }

            var control = GetMIRibbonControl(controlName);
            if (control != null && control.Enabled)
            {
                int id = control.ControlId;
                if (id > 0)
                {
                    MapInfoApplication.SetCurrentCustomTool(id);
                }
            }
        }

        private void ModifyDropDownButton(IRibbonDropDownControl miCtrl, Control control)
        {
            ModifyImageControl(miCtrl, control);
        }

        /// <summary>
        /// Wraps the children in one generated WrapPanel with the group's orientation unless a
        /// WrapPanel is already present.
        /// </summary>
        private void ModifyDropDownMenuGroup(IRibbonDropDownControl miCtrl, Control control)
        {
            if (control.Controls.FirstOrDefault(c => c.Type == Control.TypeEnum.WrapPanel) == null)
            {
                if (control.Controls.Count > 0)
                {
                    var parent = CreateWrapPanel(control.Controls, control.Orientation);
                    control.Controls = new List<Control> { parent };
                    control.Orientation = parent.Orientation;
                }
            }
        }

        /// <summary>
        /// Same naming scheme as CreateDropDownMenuGroup: "c" plus a fresh GUID without hyphens,
        /// Index 1.
        /// </summary>
        public Control CreateWrapPanel(List<Control> controls, Control.OrientationEnum orientation)
        {
            return new Control()
            {
                Type = Control.TypeEnum.WrapPanel,
                Name = "c" + Guid.NewGuid().ToString().Replace("-", ""),
                Index = 1,
                Controls = controls,
                Caption = string.Empty,
                Enabled = true,
                Visible = true,
                Orientation = orientation
            };
        }

        private void ModifyStackPanel(IStackPanel miCtrl, Control control)
        {
            // Only the two orientation values exist; anything but Horizontal becomes Vertical.
            miCtrl.Orientation = control.Orientation == Control.OrientationEnum.Horizontal
                                     ? System.Windows.Controls.Orientation.Horizontal
                                     : System.Windows.Controls.Orientation.Vertical;
        }

        private void ModifyWrapPanel(IWrapPanel miCtrl, Control control)
        {
            miCtrl.Orientation = control.Orientation == Control.OrientationEnum.Horizontal
                                     ? System.Windows.Controls.Orientation.Horizontal
                                     : System.Windows.Controls.Orientation.Vertical;
        }

        /// <summary>
        /// Steuerelement mit der xml Formatieren.
        /// </summary>
        private void ModifyControl(IMapInfoControl miCtrl, Control control)
        {
            // Does nothing unless the definition allows changing an existing control.
            if (!control.ModifyExistingControl)
            {
                return;
            }

            try
            {
                // Caption and icons are reconciled; errors are logged so AddChildren can still
                // process the children.
                if (miCtrl.Caption != control.Caption && !string.IsNullOrEmpty(control.Caption))
                {
                    miCtrl.Caption = control.Caption;
                }

                if (miCtrl is IImageControl)
                {
                    ModifyImageControl((IImageControl)miCtrl, control);
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
        }

        private int GetIndex(int controlIndex, int controlsCount)
        {
            // Clamps an index to the collection size: Index 5 with 3 controls gives 3, appending
            // at the end.
            return Math.Min(controlIndex, controlsCount);
        }

        public void SaveRibbons()
        {
            // Writes ResourcesSDK.xml into the folder of the executing assembly with a fixed
            // default namespace.
            SaveRibbons(Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "ResourcesSDK.xml"), "http://www.ribbonsdk.example/Resources");
        }

        public void SaveRibbons(string path, string resourceDefaultNameSpace = null)
        {
            // Exports MapInfo's current ribbon as a definition: main tabs, two contextual tabs,
            // every context menu and the mini toolbar, all marked as MapInfo's own.
            var ribbonXml = new Ribbon() { BackStageOptionTab = new BackStageOptionTab() { Controls = new List<Control>() } };

            ribbonXml.Tabs = new List<Tab>();
            // Index records the tab's position so a later import can insert at the same place.
            for (int t = 0; t < MapInfoApplication.Ribbon.Tabs.Count; t++)
            {
                var miTab = MapInfoApplication.Ribbon.Tabs[t];
                var serTab = new Tab
                {
                    Index = t,
                    Name = miTab.Name,
                    Caption = miTab.Caption,
                    KeyTip = miTab.KeyTip,
                    Application = AppMapInfo,
                    Groups = new List<Group>()
                };

                //************* main ribbon tabs

                for (int g = 0; g < miTab.Groups.Count; g++)
                {
                    var miGroup = miTab.Groups[g];
                    var serGroup = new Group
                    {
                        Index = g,
                        Name = miGroup.Name,
                        Caption = miGroup.Caption,
                        KeyTip = GetValue(miGroup.KeyTip),
                        Application = AppMapInfo,
                        Controls = GetControls(miGroup.Controls, miGroup.Name, serTab.Name.Substring(3))
                    };

                    serTab.Groups.Add(serGroup);
                }

                ribbonXml.Tabs.Add(serTab);
            }

            //************* context ribbon tabs
            for (int c = 0; c < MapInfoApplication.Ribbon.ContextualTabGroups.Count; c++)
            {
                var miContextTabGroup = MapInfoApplication.Ribbon.ContextualTabGroups[c];

                for (int t = 0; t < miContextTabGroup.Tabs.Count; t++)
                {
                    var miTab = miContextTabGroup.Tabs[t];
                    if (miTab.Name.Equals("TabLayerStyle") ||
                        miTab.Name.Equals("TabLayerLabeling"))
                    {
                        var serTab = new Tab
                        {
                            Index = t,
                            Name = miTab.Name,
                            Caption = miTab.Caption,
                            KeyTip = miTab.KeyTip,
                            Application = AppMapInfo,
                            Groups = new List<Group>()
                        };

                        for (int g = 0; g < miTab.Groups.Count; g++)
                        {
                            var miGroup = miTab.Groups[g];
                            // Don't include Layerstyle Translucency because linked to switch value Ontop Opacity: fails to accept linkage. (repo: 110431)
                            // Don't include not needed style controls.
                            // Don't include LabelContent because tooltip is wrong. (repo: 108554)
                            // Don't Inllcude LabelFont as ComboBox because FlyOut can't make equal buttons and combobox in one group (MapInfo bug).
                            if (!miGroup.Name.Equals("LayerStyleTranslucency")
                                && !miGroup.Name.Equals("LayerStyleImageStyles")
                                && !miGroup.Name.Equals("LabelContent")
                                && !miGroup.Name.Equals("LabelFont"))
                            {
                                var serGroup = new Group
                                {
                                    Index = g,
                                    Name = miGroup.Name,
                                    Caption = miGroup.Caption,
                                    KeyTip = GetValue(miGroup.KeyTip),
                                    Application = AppMapInfo,
                                    Controls = GetControls(miGroup.Controls, miGroup.Name, serTab.Name.Substring(3))
                                };

                                serTab.Groups.Add(serGroup);
                            }
                        }

                        ribbonXml.Tabs.Add(serTab);
                    }
                }
            }

            ribbonXml.ContextMenus = new List<ContextMenu>();

            var m = 0;
            // Every ContextMenuId member is exported, numbered in enum order.
            foreach (ContextMenuId menuId in Enum.GetValues(typeof(ContextMenuId)))
            {
                var miContextMenu = MapInfoApplication.ContextMenus.GetContextMenu(menuId);
                var serMenu = new ContextMenu
                {
                    Name = menuId.ToString(),
                    Index = m,
                    Controls = GetControls(miContextMenu.Controls, menuId.ToString(), "")
                };
                ribbonXml.ContextMenus.Add(serMenu);
                m += 1;
            }

            m = 0;
            // Controls of unknown type are dropped, while m still counts them, so exported indices
            // keep MapInfo's positions with gaps.
            ribbonXml.MapMiniToolBar = new MiniToolbar() { Controls = new List<Control>() };
            foreach (var miMiniCtrl in MapInfoApplication.ContextMenus.MapMiniToolBar.Controls)
            {
                var serMiniCtrl = GetControl(miMiniCtrl, m, "", "");
                m += 1;
                if (serMiniCtrl.Type != Control.TypeEnum.Unknown)
                {
                    ribbonXml.MapMiniToolBar.Controls.Add(serMiniCtrl);
                }
            }

            // MapInfo version and locale are stored with the export.
            ribbonXml.VersionMapInfo = MapInfoGis.GetVersion().ToString();
            ribbonXml.CultureMapInfo = Gis.GetLocale();

            ribbonXml.Save(path, null, null, null, resourceDefaultNameSpace);
        }

        /// <summary>
        /// Icon names for exported controls are looked up in MapInfo.StyleResources.dll in the
        /// program directory reported by MapInfo through a MapBasic expression.
        /// </summary>
        private ResourceReader ResourceReader
        {
            get
            {
                if (_resourceReader.IsNull())
                {
                    var fileName = Path.Combine(MapInfoApplication.EvalMapBasicCommand("ProgramDirectory$( ) "), "MapInfo.StyleResources.dll");
                    _resourceReader = new ResourceReader()
                    {
                        FileName = fileName
                    };
                }
                return _resourceReader;
            }
        }

        public global::CynoDor.Gis.MapInfo64.SerializerV2.CynoDor.Gis.MapInfo64.Serializer.ApplicationInfo AppInfo { get; set; }

        /// <summary>
        /// Converts one MapInfo control, with its children, into a definition Control; requirement
        /// fields are all None, because MapInfo controls carry no such conditions.
        /// </summary>
        private Control GetControl(IMapInfoControl miControl, int index, string parentName, string tabName)
        {
            // Allgemeine Informationen
            var control = new Control
            {
                Index = index,
                Name = miControl.Name,
                Caption = miControl.Caption,
                KeyTip = GetValue(miControl.KeyTip),
                Enabled = miControl.Enabled,
                SmallIconName = ResourceReader.GetSmallIconName(miControl.Name, parentName, tabName, miControl.ControlType),
                LargeIconName = ResourceReader.GetLargeIconName(miControl.Name, parentName, tabName, miControl.ControlType),
                Application = AppMapInfo,
                Type = GetControlType(miControl.ControlType),
                RequiresEditable = Control.BoolEnum.None,
                RequiresMappable = Control.BoolEnum.None,
                RequiresReadOnly = Control.BoolEnum.None,
                RequiresSelection = Control.BoolEnum.None,
                RequiresFrontWindow = Control.FrontWindowEnum.None
            };
            // Visible is only assigned when true.
            if (miControl.Visible) control.Visible = miControl.Visible;
            int id;
            // Help ids are kept only when their text parses as an integer.
            if (miControl.ContextHelpIdentifier != null &&
                Int32.TryParse(miControl.ContextHelpIdentifier.ToString(), out id))
            {
                control.HelpId = id;
            }

            // Spezifische Information
            var buttonControl = miControl as IRibbonButtonControl;
            if (buttonControl != null)
            {
                control.IsToggle = buttonControl.IsToggle;
                control.IsSelected = buttonControl.IsSelected;
            }

            var mapInfoCommand = miControl as ICommandControl;
            if (mapInfoCommand != null)
            {
                control.KeyGesture = GetValue(mapInfoCommand.KeyGesture);
                // Reading CallingHandler may throw; the exception is ignored and Calling stays
                // unset.
                try
                {
                    control.Calling = GetValue(mapInfoCommand.CallingHandler);
                }
                catch
                {
                }
            }

            var ribbonToolButton = miControl as IRibbonToolButtonControl;
            if (ribbonToolButton != null)
            {
                control.Cursor = ribbonToolButton.Cursor;
                control.ModifierKeys = ribbonToolButton.BModifierKeys;
                control.DrawMode = ribbonToolButton.DrawMode;
            }

            var imageControl = miControl as IImageControl;
            if (imageControl != null)
            {
                control.IsLarge = imageControl.IsLarge;
                // Every image control is recorded as coming from the style resource DLL, matching
                // the icon names found there.
                control.IconDLL = "MapInfo.StyleResources";
            }

            var stackPanel = miControl as IStackPanel;
            if (stackPanel != null)
            {
                switch (stackPanel.Orientation)
                {
                    case System.Windows.Controls.Orientation.Horizontal:
                        control.Orientation = Control.OrientationEnum.Horizontal;
                        break;
                    case System.Windows.Controls.Orientation.Vertical:
                        control.Orientation = Control.OrientationEnum.Vertical;
                        break;
                }
            }

            // Children umwandeln

            // Hier das MI Steuerelement in das interne umwandeln
            // Die Auswahl erfolgt nach der Art des Steuerelements

            var miCtrlGroup = miControl as IControlGroup;
            // Group controls convert their Controls; galleries convert groups and menu items, and
            // for a control that is both, the gallery result wins.
            if (miCtrlGroup != null)
            {
                control.Controls = GetControls(miCtrlGroup.Controls, miControl.Name, tabName);
            }

            var miRibbonGalleryControl = miControl as IRibbonGalleryControl;
            if (miRibbonGalleryControl != null)
            {
                control.Controls = GetControls(miRibbonGalleryControl, miControl.Name, tabName);
            }

            // Gallery items are always exported as large.
            if (miControl is IRibbonGalleryItem)
            {
                control.IsLarge = true;
            }

            // Empty strings become null, so absent values can be checked with one null test.
            if (string.IsNullOrEmpty(control.Name))
            {
                control.Name = null; // einfacher zu checken...
            }

            if (string.IsNullOrEmpty(control.Comment))
            {
                control.Comment = null; // einfacher zu checken...
            }

            return control;
        }

        private List<Control> GetControls(IRibbonGalleryControl ribbonGalleryControl, string parentName, string tabName)
        {
            return GetControls(ribbonGalleryControl.Groups, ribbonGalleryControl.MenuItems, parentName, tabName);
        }

        /// <summary>
        /// Gallery groups first, then menu items, each numbered from 0: two groups and three items
        /// give indices 0, 1, 0, 1, 2.
        /// </summary>
        private List<Control> GetControls(IMapInfoGalleryGroupCollection mapInfoGalleryControlCollection, IMapInfoControlCollection mapInfoControlCollection, string parentName, string tabName)
        {
            var list = mapInfoGalleryControlCollection
                .Select((t, i) => GetControl(t, i, parentName, tabName)).ToList();
            list.AddRange(mapInfoControlCollection
                .Select((t, i) => GetControl(t, i, parentName, tabName)));
            return list;
        }

            private List<Control> GetControls(IMapInfoControlCollection mapInfoControlCollection, string parentName, string tabName)
        {
            // Returns null rather than an empty list for an empty collection, so callers store
            // null Controls.
            if (mapInfoControlCollection == null || mapInfoControlCollection.Count == 0)
            {
                return null;
            }

            var controls = new List<Control>();
            for (int i = 0; i < mapInfoControlCollection.Count; i++)
            {
                var miControl = mapInfoControlCollection[i];
                // die Umwandlung in die internen Steuerelement
                var ctrl = GetControl(miControl, i, parentName, tabName);
                controls.Add(ctrl);
            }
            return controls;
        }

        private Control.TypeEnum GetControlType(ControlType controlType)
        {
            // MapInfo types without a case, WrapPanel among them, map to Unknown, which
            // SaveRibbons drops from the mini toolbar.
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
                default:
                    return Control.TypeEnum.Unknown;
            }
        }

        /// <summary>
        /// Follows the child with the lowest Index at each level until a Button or ToolButton with
        /// Index 0 appears: for a split button holding group(Index 1)[tool(Index 0), button(Index
        /// 1)] it returns the tool; it returns null when a level has no children.
        /// </summary>
        private Control GetFirstCommandButton(Control control)
        {
            if (control.IsNull())
            {
                return null;
            }

            if (control.Type == Control.TypeEnum.ToolButton || control.Type == Control.TypeEnum.Button)
            {
                if (control.Index == 0)
                {
                    return control;
                }
            }

            if (control.Controls == null)
            {
                return null;
            }

            return GetFirstCommandButton(control.Controls.OrderBy(c => c.Index).FirstOrDefault());
        }

        /// <summary>
        /// "tolerancecursor" becomes the current ToleranceCursor; with a DLL the result is cursor +
        /// " FILE \"x.dll\"", without one the cursor string alone.
        /// </summary>
        private string GetCursor(string cursor, string cursorDll)
        {
            if (cursor.IsEqual(ToleranceCursorString))
            {
                cursor = ToleranceCursor;
            }

            if (!string.IsNullOrEmpty(cursorDll))
            {
                return cursor + " FILE \"" + cursorDll + "\"";
            }

            return cursor;
        }

        /// <summary>
        /// Without a DLL the icon is a file next to the resource file, then one folder above, else
        /// null: for C:\a\b\ribbon.xml and "i.png", C:\a\b\i.png then C:\a\i.png.
        /// </summary>
        private Uri GetUri(string iconName, string iconDll)
        {
            if (string.IsNullOrEmpty(iconName))
            {
                return null;
            }

            if (string.IsNullOrEmpty(iconDll))
            {
                string path = Path.Combine(Path.GetDirectoryName(ResourceFilePath), iconName);
                if (!File.Exists(path))
                {
                    path = Path.Combine(Path.GetDirectoryName(ResourceFileParentPath), iconName);
                }
                if (!File.Exists(path))
                {
                    return null;
                }

                return new Uri("file:" + path);
            }

            // Der Pfad darf nicht absolut sein, relative reicht aus: vorher: "file:///MyAssembly.dll;component/resources/MyImage.gif");
            try
            {
                return new Uri("pack://application:,,,/" + iconDll + ";component/" + iconName, UriKind.RelativeOrAbsolute);
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(new Exception("Error for Image " + iconName.Highlight() + ": ", ex));
                return null;
            }
        }

        /// <summary>
        /// Tries the prefixed name first, then the plain name; errors are logged and null returned.
        /// </summary>
        public System.Windows.Controls.Control GetWindowsControl(string name, string app = null)
        {
            try
            {
                // Zuerst mit den Machtanspruch der calling app korrektes Element suchen (unabhängig von einer globalen Funktion)
                var currentControl = WindowsControlList.FirstOrDefault(c => c.Name.IsEqual(GetUniqueName(name, app)));
                // Ansonsten mit dem gegebenen Namen suchen
                if (currentControl == null)
                {
                    currentControl = WindowsControlList.FirstOrDefault(c => c.Name.IsEqual(name));
                }
                return currentControl;
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(ex);
            }
            return null;
        }

        /// <summary>
        /// Prefixed name first, then plain; a RemotingException drops the cached control list and
        /// the search is repeated once against a freshly built list, returning null if that also
        /// fails.
        /// </summary>
        private IMapInfoControl GetMIRibbonControl(string name, string app = null)
        {
            try
            {
                // Zuerst mit den Machtanspruch der calling app korrektes Element suchen (unabhängig von einer globalen Funktion)
                var currentControl = MiControlList.FirstOrDefault(c => c.Name.IsEqual(GetUniqueName(name, app)));
                // Ansonsten mit dem gegebenen Namen suchen
                if (currentControl.IsNull())
                {
                    currentControl = MiControlList.FirstOrDefault(c => c.Name.IsEqual(name));
                }
                return currentControl;
            }
            catch (RemotingException ex)
            {
                _miControlList = null;
                ErrorHandler.Write(ex);
            }

            // Noch einmal versuchen
            try
            {
                // Zuerst mit den Machtanspruch der calling app korrektes Element suchen (unabhängig von einer globalen Funktion)
                var currentControl = MiControlList.FirstOrDefault(c => c.Name.IsEqual(GetUniqueName(name, app)));
                // Ansonsten mit dem gegebenen Namen suchen
                if (currentControl.IsNull())
                {
                    currentControl = MiControlList.FirstOrDefault(c => c.Name.IsEqual(name));
                }
                return currentControl;
            }
            catch (RemotingException ex)
            {
                ErrorHandler.Write(ex);
            }

            return null;
        }

        /// <summary>
        /// MBX file names seen at the last refresh; null means the control cache must be rebuilt.
        /// </summary>
        private IList<String> MapBasicApplications { get; set; }

        /// <summary>
        /// Compares the loaded MapBasic applications with the last snapshot, case-insensitively;
        /// any addition or removal, or the first call, stores the new list and drops the control
        /// cache.
        /// </summary>
        public void RefreshMIControls()
        {
            // Liste der MapBasicApplications erstellen und anschliessend überprüfen
            var miMapBasicApplications = MapInfoApplication.MapBasicApplications
                .Select(a => a.MbxFileName)
                .ToList();

            if (MapBasicApplications != null)
            {
                // prüfe auf entfernte Applications
                var inNew = MapBasicApplications.Except(miMapBasicApplications, StringComparer.OrdinalIgnoreCase).ToList();
                // prüfe auf neue Applications
                var inOld = miMapBasicApplications.Except(MapBasicApplications, StringComparer.OrdinalIgnoreCase).ToList();
                if (inNew.Any() || inOld.Any())
                {
                    // alle Elemente neu einlesen
                    MapBasicApplications = null;
                }
            }

            if (MapBasicApplications != null)
            {
                return;
            }

            // sonst
            MapBasicApplications = miMapBasicApplications;
            _miControlList = null;
        }

        /// <summary>
        /// Alle IMapInfoControl der Kontextmenüs.
        /// </summary>
        private List<IMapInfoControl> GetMIContextMenuControls()
        {
            var list = new List<IMapInfoControl>();
            list.AddRange(GetMIContextMenuControls(ContextMenuId.CommandTable));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.CosmeticLayer));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.DummyObjectStandardStyleMenu));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.DummyObjectTextStyleMenu));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.DummyObjectThematicsMenu));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.EditObjectRotationSelection));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.Handlet));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.LayoutView));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.ListBox));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.ListBoxItem));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.LEGEND));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.LEGENDCUSTOMSYMBOL));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.LEGENDFOLDER));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.LEGENDVARIABLETEXT));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.Map));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.ModifyObjectRotationSelecction));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.Node));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.NodeAttachHotLink));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.NodeBasicImage));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.NodeContainer));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.NodeDetachHotLink));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.NodeEditObject));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.NodeEditProperties));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.NodeFolder));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.NodeOleObject));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.NodePlain));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.NodePngRasterImage));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.Objectlet));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.RowHeader));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.Selection));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.SelectionNode));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.TableRaster));
            list.AddRange(GetMIContextMenuControls(ContextMenuId.TableVector));
            return list;
        }

        /// <summary>
        /// A menu MapInfo does not return yields an empty list; a control that fails to be read is
        /// logged and skipped.
        /// </summary>
        private List<IMapInfoControl> GetMIContextMenuControls(ContextMenuId menuId)
        {
            var menu = MapInfoApplication.ContextMenus.GetContextMenu(menuId);

            if (menu.IsNull())
            {
                return new List<IMapInfoControl>();
            }

            var allControls = new List<IMapInfoControl>();

            foreach (var miControl in menu.Controls)
            {
                try
                {
                    allControls.Add(miControl);
                }
                catch (Exception ex)
                {
                    ErrorHandler.Write(new Exception("Error getting controls of ContextMenu [" + menuId + "].", ex));
                }
            }

            return allControls;
        }

        /// <summary>
        /// Tabs and groups without a name are skipped; a failing group is logged and the scan
        /// continues with the next group.
        /// </summary>
        private List<IMapInfoControl> GetMIControls()
        {
            // Alle IMapInfoControl des Ribbon.
            var allControls = new List<IMapInfoControl>();
            foreach (var tab in MapInfoApplication.Ribbon.Tabs.Where(c => c.Name != null))
            {
                foreach (var group in tab.Groups.Where(c => c.Name != null))
                {
                    try
                    {
                        var controls = GetMIControls(group.Controls);
                        if (controls != null && controls.Count > 0)
                        {
                            allControls.AddRange(controls);
                        }
                    }
                    catch (Exception ex)
                    {
                        ErrorHandler.Write(new Exception("Error getting controls of tab [" + tab.Name + "].", ex));
                    }
                }
            }

            // Context menu controls are appended after ribbon controls, so a ribbon control wins
            // when names collide in FirstOrDefault lookups.
            allControls.AddRange(GetMIContextMenuControls());

            return allControls;
        }

        /// <summary>
        /// Liest alle Steuerelemente einer Collection rekursiv ein.
        /// </summary>
        private List<IMapInfoControl> GetMIControls(IMapInfoControlCollection controls)
        {
            if (controls == null || controls.Count == 0)
            {
                return null;
            }

            var allControls = new List<IMapInfoControl>();
            foreach (var miCtrl in controls.Where(c => c.Name != null))
            {
                var miCtrlGrp = miCtrl as IControlGroup;
                if (miCtrlGrp != null)
                {
                    try
                    {
                        var childControls = GetMIControls(miCtrlGrp.Controls);
                        if (childControls != null && childControls.Count > 0)
                        {
                            allControls.AddRange(childControls);
                        }
                    }
                    catch (Exception ex)
                    {
                        ErrorHandler.Write(new Exception("Error getting controls of group [" + miCtrl.Name + "].", ex));
                    }
                }
                allControls.Add(miCtrl);
            }

            return allControls;
        }

        /// <summary>
        /// Prefixes the application name except for MapInfo's own: ("Btn", "Tools") gives
        /// "ToolsBtn", ("Btn", "MapInfo") gives "Btn", and a null app gives "Btn" because
        /// concatenating null adds nothing.
        /// </summary>
        public string GetUniqueName(string name, string app)
        {
            return (app != AppMapInfo) ? app + name : name ?? string.Empty;
        }

        public IRibbonTab GetMIRibbonTab(string name, string app = null)
        {
            // Without an app argument the add-in name is used as prefix; the plain name is the
            // fallback.
            return MapInfoApplication.Ribbon.Tabs.FirstOrDefault(t => t.Name.IsEqual(GetUniqueName(name, app ?? AddInName))) ??
                MapInfoApplication.Ribbon.Tabs.FirstOrDefault(t => t.Name.IsEqual(name));
        }

        public IRibbonControlGroup GetMIRibbonGroup(Group ribGroup, IRibbonTab ribTab)
        {
            if (ribTab.IsNull())
            {
                return null;
            }

            // The tab is resolved by its plain Name, then the group by unique name with the plain
            // name as fallback.
            var miRibbonTab = GetMIRibbonTab(ribTab.Name);
            var miRibbonGroup = miRibbonTab?.Groups.FirstOrDefault(t => t.Name.IsEqual(ribGroup.UniqueName));
            if (miRibbonGroup.IsNull())
            {
                miRibbonGroup = miRibbonTab?.Groups.FirstOrDefault(t => t.Name.IsEqual(ribGroup.Name));
            }
            return miRibbonGroup;
        }

        public IRibbonControlGroup GetMIRibbonGroup(string name, IRibbonTab ribTab, string app)
        {
            if (ribTab.IsNull())
            {
                return null;
            }

            // Like the overload above, but both lookups use the given application for prefixing.
            var miRibbonTab = GetMIRibbonTab(ribTab.Name, app);
            var miRibbonGroup = miRibbonTab?.Groups.FirstOrDefault(t => t.Name.IsEqual(GetUniqueName(name, app)));
            if (miRibbonGroup.IsNull())
            {
                miRibbonGroup = miRibbonTab?.Groups.FirstOrDefault(t => t.Name.IsEqual(name));
            }
            return miRibbonGroup;
        }

        public IMapInfoControlCollection GetMIRibbonControlGroup(string name, string app)
        {
            var miRibbonGroup = GetMIRibbonControl(name, app);
            // Returns null when no control is found; a found control that is not a group makes the
            // cast throw.
            return ((IControlGroup)miRibbonGroup)?.Controls;
        }

        #region Liste aller Items einlesen
        /// <summary>
        /// Alle Steuerelemente des Ribbon.
        /// </summary>
        private List<Control> GetControls()
        {
            // Controls of the loaded definition plus those of ApplicationRibbon, merged with
            // AddRangeUnique.
            var allControls = GetControlsList(Ribbon);
            allControls.AddRangeUnique(GetControlsList(ApplicationRibbon));
            return allControls;
        }

        public List<Control> GetControlsList(Ribbon ribbonXml)
        {
            var allControls = new List<Control>();

            // Tabs, mini toolbar and context menus are flattened; backstage options are not
            // included.
            foreach (var tab in ribbonXml.Tabs)
            {
                foreach (var group in tab.Groups)
                {
                    allControls.AddRange(GetControlsRecursive(group.Controls));
                }
            }

            if (ribbonXml.MapMiniToolBar != null)
            {
                allControls.AddRange(GetControlsRecursive(ribbonXml.MapMiniToolBar.Controls));
            }

            if (ribbonXml.ContextMenus != null)
            {
                foreach (var menu in ribbonXml.ContextMenus)
                {
                    allControls.AddRange(GetControlsRecursive(menu.Controls));
                }
            }

            return allControls;
        }

        private List<Control> GetControlsRecursive(List<Control> controls)
        {
            var allControls = new List<Control>();

            foreach (var control in controls)
            {
                // Children are added before their parent, recursing to any depth.
                if (control.Controls?.Count > 0)
                {
                    allControls.AddRange(GetControlsRecursive(control.Controls));
                }

                // Snapshots the cursor at flattening time, so a later change to Cursor, such as
                // ModifySplitButton copying one in, does not hide a tolerance tool from
                // UpdateToleranceCursor.
                control.OriginalCursor = control.Cursor;
                allControls.Add(control);
            }

            return allControls;
        }
        #endregion

        private string GetValue(string value)
        {
            // Normalizes empty strings to null for export.
            return string.IsNullOrEmpty(value) ? null : value;
        }

        #region MapInfoRibbonToolTip im MapInfoApplication-Format
        /// <summary>
        /// Tabs and groups have no key gesture and no requirements, so their disabled text is the
        /// plain default.
        /// </summary>
        private MapInfoRibbonToolTip CreateMIToolTip(Tab tab)
        {
            return CreateMIToolTip(tab.ToolTipDescription, tab.ToolTipText, tab.ToolTipDisabledText, tab.Caption,
                                   string.Empty, new Requirements());
        }

        private MapInfoRibbonToolTip CreateMIToolTip(Group group)
        {
            return CreateMIToolTip(group.ToolTipDescription, group.ToolTipText, group.ToolTipDisabledText, group.Caption,
                                   string.Empty, new Requirements());
        }

        /// <summary>
        /// Controls include their key gesture and requirements, which feed header and disabled
        /// text.
        /// </summary>
        private MapInfoRibbonToolTip CreateMIToolTip(Control control)
        {
            return CreateMIToolTip(control.ToolTipDescription, control.ToolTipText,
                                   control.ToolTipDisabledText, control.Caption, control.KeyGesture, new Requirements(control));
        }

        private MapInfoRibbonToolTip CreateMIToolTip(string description, string text, string disabledText, string ctrlCaption,
                                                     string ctlKeyGesture, Requirements reqs)
        {
            // No tooltip at all when there is no main text, even if a description exists.
            if (string.IsNullOrEmpty(text))
            {
                return null;
            }

            // Header falls back to the caption and appends the gesture: empty description, caption
            // "Zoom", gesture "Ctrl+Z" give "Zoom (Ctrl+Z)".
            string header = description;
            if (string.IsNullOrEmpty(header))
            {
                header = ctrlCaption;
            }

            if (!string.IsNullOrEmpty(ctlKeyGesture))
            {
                header += " (" + ctlKeyGesture + ")";
            }

            // A missing disabled text is derived from the control's requirements.
            if (string.IsNullOrEmpty(disabledText))
            {
                disabledText = GetDisableToolTip(reqs);
            }

            // Placement and offsets are fixed for every full tooltip.
            return new MapInfoRibbonToolTip
            {
                ToolTipDescription = header,
                ToolTipText = text,
                ToolTipDisabledText = disabledText,
                Placement = PlacementMode.Left,
                HorizontalOffSet = 230,
                VerticalOffSet = 66
            };
        }

        /// <summary>
        /// Menu items get text only, placed at the mouse, hidden while disabled.
        /// </summary>
        private MapInfoRibbonToolTip CreateSimpleToolTip(Control control)
        {
            if (string.IsNullOrEmpty(control.ToolTipText))
            {
                return null;
            }
            return new MapInfoRibbonToolTip
            {
                ToolTipText = control.ToolTipText,
                ShowSimpleToolTip = true,
                ShowHelpText = false,
                ShowOnDisabled = false,
                Placement = PlacementMode.Mouse,
            };
        }

        /// <summary>
        /// Front-window requirements take precedence, then editable plus selection, editable,
        /// selection, table, and finally the plain default; each resource key falls back to
        /// "DefaultDisabledText".
        /// </summary>
        private string GetDisableToolTip(Requirements reqs)
        {
            if (reqs.FrontWindow != Control.FrontWindowEnum.None)
            {
                return GetWindowTooltip(reqs);
            }

            if (reqs.Editable != Control.BoolEnum.None && reqs.Selection != Control.BoolEnum.None)
            {
                return GetResourceString("DefaultDisabledTextRequiresSelectionEditable", GetResourceString("DefaultDisabledText"));
            }

            if (reqs.Editable != Control.BoolEnum.None)
            {
                return GetResourceString("DefaultDisabledTextRequiresLayerEditable", GetResourceString("DefaultDisabledText"));
            }

            if (reqs.Selection != Control.BoolEnum.None)
            {
                return GetResourceString("DefaultDisabledTextRequiresSelection", GetResourceString("DefaultDisabledText"));
            }
            if (!string.IsNullOrEmpty(reqs.Table))
            {
                return GetResourceString("DefaultDisabledTextRequiresTable", GetResourceString("DefaultDisabledText"));
            }

            return GetResourceString("DefaultDisabledText");
        }

        private string GetWindowTooltip(Requirements reqs)
        {
            if (reqs.FrontWindow == Control.FrontWindowEnum.None)
            {
                return string.Empty;
            }

            switch (reqs.FrontWindow)
            {
                case Control.FrontWindowEnum.Map:
                    // If the definition has no resource for the key, the built-in window text
                    // formatted with the window type name is used.
                    return GetResourceString("DefaultDisabledTextRequiresFrontMap", string.Format(Resources.DisableTextWindow, Resources.WindowTypeMap));

                case Control.FrontWindowEnum.Layout:
                    return GetResourceString("DefaultDisabledTextRequiresFrontLayout", string.Format(Resources.DisableTextWindow, Resources.WindowTypeLayout));

                case Control.FrontWindowEnum.Browser:
                    return GetResourceString("DefaultDisabledTextRequiresFrontBrowser", string.Format(Resources.DisableTextWindow, Resources.WindowTypeBrowser));

                default:
                    return string.Empty;
            }
        }

        #endregion

        #region MapInfo-Elemente aus dem Ribbon entfernen

        /// <summary>
        /// Backstage entries first, then both definition copies are walked to remove or hide their
        /// controls.
        /// </summary>
        public void CleanUp()
        {
            RemoveBackStageTabs();
            RibbonsCleanUp(Ribbon);
            RibbonsCleanUp(ApplicationRibbon);
        }

        public void RibbonsCleanUp(Ribbon ribbonXml)
        {
            // Ribbon tabs, context menus and mini toolbar, in that order.
            RemoveRibbons(ribbonXml);
            RemoveContextMenus(ribbonXml);
            RemoveMiniToolbars(ribbonXml);
        }

        private void RemoveMiniToolbars(Ribbon ribbonXml)
        {
            if (ribbonXml.IsNull())
            {
                ribbonXml = Ribbon;
            }

            if (ribbonXml.MapMiniToolBar.IsNotNull())
            {
                // Each definition control is removed from MapInfo's mini toolbar or hidden, using
                // the ownership rule in RemoveRibbonControl.
                foreach (var ctrl in ribbonXml.MapMiniToolBar.Controls)
                {
                    RemoveRibbonControl(ctrl, MapInfoApplication.ContextMenus.MapMiniToolBar.Controls);
                }
            }
        }

        private void RemoveContextMenus(Ribbon ribbonXml)
        {
            if (ribbonXml.IsNull())
            {
                ribbonXml = Ribbon;
            }

            if (ribbonXml.ContextMenus.IsNotNull())
            {
                foreach (var menu in ribbonXml.ContextMenus)
                {
                    // Same name-to-enum parsing as when building; an unknown name throws
                    // ArgumentException.
                    ContextMenuId menuId = ((ContextMenuId)Enum.Parse(typeof(ContextMenuId), menu.Name));
                    var miContextMenu = MapInfoApplication.ContextMenus.GetContextMenu(menuId);
                    if (miContextMenu != null)
                    {
                        // A menu without controls is treated as an empty list.
                        foreach (var ctrl in menu.Controls ?? new List<Control>())
                        {
                            RemoveRibbonControl(ctrl, miContextMenu.Controls);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Only entries this instance added are removed, because both checks use fields set during
        /// CreateBackStageTabs.
        /// </summary>
        private void RemoveBackStageTabs()
        {
            // Kontrolleiste
            if (AddinAboutSection != null)
            {
                var addinAboutTab = MapInfoApplication.BackStage.GetBackStageTab(BackStageTabs.BackStageTabAbout);
                addinAboutTab.Controls.Remove(AddinAboutSection);
            }

            // Kontrolleiste: Extras
            if (AddInOption != null && !string.IsNullOrEmpty(OptionGroupName))
            {
                if (MapInfoApplication.BackStage.GetBackStageOptionTab().IsNotNull())
                {
                    // All controls of the add-in's option group are removed before the option
                    // itself; ToList copies the collection so removal does not disturb the loop.
                    var addinOptionGroup = (IControlGroup)MapInfoApplication.BackStage.GetBackStageOptionTab().Controls.FirstOrDefault(c => c.Name == OptionGroupName);
                    foreach (var item in addinOptionGroup.Controls.ToList())
                    {
                        addinOptionGroup.Controls.Remove(item);
                    }
                    MapInfoApplication.BackStage.GetBackStageOptionTab().RemoveOption(AddInOption, OptionGroupName);
                }
            }
        }

        /// <summary>
        /// Auf dem Ribbon allen Code löschen.
        /// </summary>
        private void RemoveRibbons(Ribbon ribbonXml)
        {
            if (ribbonXml == null)
            {
                ribbonXml = Ribbon;
            }

            // Every definition tab goes through RemoveRibbonTab(Tab), which deletes own tabs and
            // only cleans foreign ones.
            foreach (var miTab in ribbonXml.Tabs)
            {
                RemoveRibbonTab(miTab);
            }
        }

        /// <summary>
        /// Löscht ein Tab.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="application"></param>
        public void RemoveRibbonTab(string name, string application)
        {
            try
            {
                IRibbonTab miTab = GetMIRibbonTab(name, application);
                if (miTab.IsNull())
                {
                    return;
                }

                // Removes the tab from MapInfo, then from ApplicationRibbon so later cleanup does
                // not meet it again.
                MapInfoApplication.Ribbon.Tabs.Remove(miTab);

                ApplicationRibbon.RemoveChild(name, application);
            }
            catch (RibbonControlException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new RibbonControlException(AddInName, name, ex);
            }
        }

        /// <summary>
        /// Löscht ein Tab.
        /// </summary>
        public void RemoveRibbonTab(Tab tab)
        {
            try
            {
                if (tab == null)
                {
                    return;
                }

                var mifTab = GetMIRibbonTab(tab.UniqueName);
                if (mifTab == null)
                {
                    return;
                }

                // Nur das eigene AddIn-Tab soll gelöscht werden
                if (tab.Application.IsEqual(AddInName))
                {
                    MapInfoApplication.Ribbon.Tabs.Remove(mifTab);
                    return;
                }

                foreach (var ribGroup in tab.Groups)
                {
                    RemoveRibbonGroup(ribGroup, mifTab.Groups);
                }
            }
            catch (RibbonControlException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new RibbonControlException(AddInName, tab, ex);
            }
        }

        /// <summary>
        /// Löscht MapInfo Element aus dem MapInfo-Ribbon.
        /// </summary>
        /// <param name="name">UniqueName der Steuerelementgruppe.</param>
        /// <param name="tabName">Der Tabname</param>
        /// <param name="application">Name der Applikation. (string.Empty oder null für alle nicht eigene.)</param>
        public void RemoveRibbonGroup(string name, string tabName, string application)
        {
            try
            {
                var tab = GetMIRibbonTab(tabName, application);
                if (tab == null)
                {
                    return;
                }

                // Nun eine bestimmte Gruppe
                var grp = tab.Groups.FirstOrDefault(c => c.Name.IsEqual(name)) ??
                    tab.Groups.FirstOrDefault(c => c.Name.IsEqual(GetUniqueName(name, application)));
                if (grp.IsNotNull())
                {
                    tab.Groups.Remove(grp);
                    // The group is also removed from the matching tab in ApplicationRibbon if that
                    // tab can be found.
                    var parentTab = ApplicationRibbon.GetControl(tabName);

                    var mixml = parentTab as IMiXml;
                    if (mixml != null)
                    {
                        mixml.RemoveChild(name, application);
                    }
                }
            }
            catch (RibbonControlException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new RibbonControlException(application, name, ex);
            }
        }

        /// <summary>
        /// Löscht die RibbonGroup.
        /// </summary>
        public void RemoveRibbonGroup(Group group, IRibbonControlGroupCollection miControlGrpColl)
        {
            try
            {
                var foundGroup = miControlGrpColl.FirstOrDefault(c => c.Name.IsEqual(group.UniqueName));
                if (foundGroup.IsNull())
                {
                    return;
                }

                // Nur das eigene AddIn-Control soll gelöscht werden
                if (group.Application.IsEqual(AddInName))
                {
                    miControlGrpColl.Remove(foundGroup);
                    return;
                }

                foreach (var ctrl in group.Controls)
                {
                    RemoveRibbonControl(ctrl, foundGroup.Controls);
                }
            }
            catch (RibbonControlException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new RibbonControlException(AddInName, group, ex);
            }
        }

        /// <summary>
        /// Löscht map info control
        /// </summary>
        public void RemoveRibbonControl(Control control, IMapInfoControlCollection controls)
        {
            try
            {
                // A null Name is replaced by an empty string before UniqueName is read.
                if (control.Name == null)
                {
                    control.Name = string.Empty;
                }

                var foundControl = controls.FirstOrDefault(c => c.Name.IsEqual(control.UniqueName));
                if (foundControl.IsNull())
                {
                    return;
                }

                // Children are handled before the control itself, so nested own controls inside a
                // foreign container are still removed.
                if (control.Controls != null)
                {
                    // hier nun die Children abfragen
                    foreach (var child in control.Controls)
                    {
                        // null prüfen
                        var controlGroup = foundControl as IControlGroup;
                        if (controlGroup != null)
                        {
                            RemoveRibbonControl(child, controlGroup.Controls);
                        }
                    }
                }

                // Nur das eigene AddIn-Control soll gelöscht werden
                if (control.Application.IsEqual(AddInName))
                {
                    controls.Remove(foundControl);
                }
                else
                {
                    // nur ausblenden
                    if (!control.Visible)
                    {
                        foundControl.Visible = !control.Visible;
                    }
                }
            }
            catch (RibbonControlException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new RibbonControlException(AddInName, control, ex);
            }
        }

        public void RemoveRibbonControl(string name, string app, string parentName,
            IMapInfoControlCollection controls)
        {
            try
            {
                if (controls == null)
                {
                    return;
                }

                // Plain name first, then prefixed; a hit is removed from MapInfo and from the
                // parent in ApplicationRibbon.
                var foundControl = controls.FirstOrDefault(c => c.Name.IsEqual(name)) ??
                    controls.FirstOrDefault(c => c.Name.IsEqual(GetUniqueName(name, app)));
                if (foundControl != null)
                {
                    var mixml = ApplicationRibbon.GetControl(parentName) as IMiXml;
                    if (mixml != null)
                    {
                        mixml.RemoveChild(name, app);
                    }
                    controls.Remove(foundControl);
                    return;
                }

                // Otherwise every group in the collection is searched recursively through a global
                // lookup of its name; errors in one branch are logged and the others are still
                // searched.
                foreach (var miControl in controls)
                {
                    try
                    {
                        if (miControl is IControlGroup)
                        {
                            // nachsuchen
                            var controlGroup = GetMIRibbonControlGroup(miControl.Name, app);
                            RemoveRibbonControl(name, app, parentName, controlGroup);
                        }
                    }
                    catch (Exception ex)
                    {
                        ErrorHandler.Write(ex);
                    }
                }
            }
            catch (RibbonControlException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new RibbonControlException(app, name, ex);
            }
        }

        #endregion

        #region window windowtype reset
        public void ResetRibbon(Control.FrontWindowEnum windowtype)
        {
        }
        #endregion

        #region Techniken, um Controls anzupassen

        /// <summary>
        /// Ändert den Command eines Controls.
        /// </summary>
        public void AlterControlCalling(string controlName, string calling)
        {
            // An empty calling leaves the control unchanged.
            if (string.IsNullOrEmpty(calling))
            {
                return;
            }

            var miCtrl = GetMapInfoControl(controlName);
            if (miCtrl.IsNull() || !(miCtrl is ICommandControl))
            {
                return;
            }

            var ctrl = miCtrl as ICommandControl;

            // Versuchen in Integer umzuwandeln
            int cmdId;
            // A numeric calling becomes the MapInfo command id, as in ModifyCommandControl.
            if (int.TryParse(calling, out cmdId))
            {
                ctrl.CommandId = cmdId;
                return;
            }

            // Otherwise a new command without a predicate is attached, with the calling string as
            // parameter and only the control name as info.
            ctrl.Command = (new DelegateCommand(new CmdControlInfo { Name = controlName },
                                                OnButtonClick, calling)).ViewToContractAdapter();
            ctrl.CommandParameter = calling;
        }

        /// <summary>
        /// Schaltet ein Control sichtbar oder nicht sichtbar.
        /// </summary>
        /// <remarks>
        /// Controls in einer Gruppe können nicht einzeln versteckt werden.
        /// </remarks>
        public void AlterControlVisible(string controlName, Control.BoolEnum? flag)
        {
            // None and a null flag leave visibility unchanged.
            var miCtrl = GetMapInfoControl(controlName);
            if (miCtrl != null && flag != null)
            {
                switch (flag.Value)
                {
                    case Control.BoolEnum.False:
                        miCtrl.Visible = false;
                        break;
                    case Control.BoolEnum.True:
                        miCtrl.Visible = true;
                        break;
                }
            }
        }

        public void AlterControlSelect(string controlName, Control.BoolEnum? flag)
        {
            var miCtrl = GetMapInfoControl(controlName);
            var miButtonCtrl = miCtrl as IRibbonButtonControl;
            // Only toggle buttons have their selection state changed.
            if (miButtonCtrl != null && flag != null && miButtonCtrl.IsToggle)
            {
                switch (flag.Value)
                {
                    case Control.BoolEnum.False:
                        miButtonCtrl.IsSelected = false;
                        break;
                    case Control.BoolEnum.True:
                        miButtonCtrl.IsSelected = true;
                        break;
                }
            }
        }

        /// <summary>
        /// Schaltet ein Control aktiv oder inaktiv.
        /// </summary>
        /// <remarks>
        /// Controls in einer Gruppe können nicht einzeln aktiviert oder deaktiviert werden.
        /// </remarks>
        public void AlterControlEnable(string name, Control.BoolEnum? enable)
        {
            // None and null do nothing; True and False go to the bool overload, which may throw
            // for unknown names.
            switch (enable)
            {
                case Control.BoolEnum.False:
                    AlterControlEnable(name, false);
                    break;
                case Control.BoolEnum.True:
                    AlterControlEnable(name, true);
                    break;
            }
        }

        public IMapInfoControl GetMapInfoControl(string controlName)
        {
            // The add-in's prefixed name is tried first.
            return GetMIRibbonControl(controlName, AddInName);
        }

        /// <summary>
        /// Ändert den Caption eines Controls.
        /// </summary>
        public void AlterControl(Control control)
        {
            var miRibbonCtrl = GetMapInfoControl(control.Name);
            // Only the caption is changed, and only when it differs.
            if (miRibbonCtrl.IsNotNull() && !miRibbonCtrl.Caption.IsEqual(control.Caption))
            {
                miRibbonCtrl.Caption = control.Caption;
            }
        }

        public IRibbonControlGroup GetRibbonGroup(Group ribGroup, IRibbonTab ribTab)
        {
            if (ribTab.IsNull())
            {
                return null;
            }

            var miRibbonTab = GetMIRibbonTab(ribTab.Name);

            if (miRibbonTab.IsNotNull())
            {
                // Finds the group by prefixed or unique name; when absent it is inserted at the
                // clamped index with the definition's caption and visibility.
                var miRibbonGroup = miRibbonTab.Groups.FirstOrDefault(t => t.Name.IsEqual(GetUniqueName(ribGroup.Name, AddInName))) ??
                    miRibbonTab.Groups.FirstOrDefault(t => t.Name.IsEqual(ribGroup.UniqueName));

                if (miRibbonGroup.IsNull())
                {
                    var num = ribGroup.Index < miRibbonTab.Groups.Count ? ribGroup.Index : miRibbonTab.Groups.Count;
                    miRibbonGroup = miRibbonTab.Groups.Insert(num, ribGroup.UniqueName, ribGroup.Caption);
                    miRibbonGroup.Visible = ribGroup.Visible;
                }
                return miRibbonGroup;
            }
            return null;
        }


        private void AlterControlEnable(string name, bool enable, MapInfoRibbonToolTip tooltip)
        {
            var miCtrl = GetMapInfoControl(name);
            if (miCtrl != null)
            {
                // A tooltip is only set when given, so enabling keeps the current one.
                if (tooltip != null)
                {
                    miCtrl.ToolTip = tooltip;
                }

                miCtrl.Enabled = enable;
            }
        }

        /// <summary>
        /// Aktiviert ein Control oder deaktiviert es
        /// Controls in einer Gruppe können nicht einzeln aktiviert oder deaktiviert werden.
        /// </summary>
        public void AlterControlEnable(string name, bool enable)
        {
            MapInfoRibbonToolTip tooltip = null;
            // Disabling a control needs its definition, to rebuild the tooltip with the disabled
            // text; an unknown name throws, unless the control list is empty.
            if (enable == false && ControlList.Count > 0)
            {
                var foundControl = ControlList.FirstOrDefault(c => c.UniqueName.IsEqual(GetUniqueName(name, AddInName))) ??
                    ControlList.FirstOrDefault(c => c.UniqueName.IsEqual(name));
                if (foundControl.IsNull())
                {
                    throw new Exception("Unknown Control " + name.Highlight());
                }
                tooltip = CreateMIToolTip(foundControl);
            }

            AlterControlEnable(name, enable, tooltip);
        }

        public void AlterControlEnableByRequirements(AlterControlXml parameters)
        {
            // An unknown control throws with a resource message naming it.
            var foundControl = ControlList.FirstOrDefault(c => c.UniqueName.IsEqual(GetUniqueName(parameters.Name, AddInName))) ??
                ControlList.FirstOrDefault(c => c.UniqueName.IsEqual(parameters.Name));
            if (foundControl == null)
            {
                throw new Exception(string.Format(Resources.RequirementsNotAllowedError, parameters.Name));
            }

            foundControl.RequiresSelection = parameters.RequiresSelection;

            // RequiresWritable is stored inverted as RequiresReadOnly: False gives True, True
            // gives False, anything else None.
            switch (parameters.RequiresWritable)
            {
                case Control.BoolEnum.False:
                    foundControl.RequiresReadOnly = Control.BoolEnum.True;
                    break;
                case Control.BoolEnum.True:
                    foundControl.RequiresReadOnly = Control.BoolEnum.False;
                    break;
                default:
                    foundControl.RequiresReadOnly = Control.BoolEnum.None;
                    break;
            }

            foundControl.RequiresEditable = parameters.RequiresEditableLayer;
            foundControl.RequiresMappable = parameters.RequiresMappable;
            foundControl.RequiresTable = parameters.RequiresTable;
            foundControl.RequiresFrontWindow = parameters.RequiresFrontWindow;

            // The new requirements are evaluated at once only when the control exists in MapInfo.
            if (GetMapInfoControl(parameters.UniqueName).IsNotNull())
            {
                // A front window id of 0 means no window, so the type is None.
                var frontWindowType = Gis.FrontWindowId > 0 ? ConvertFrontWindowType(Gis.FrontWindowType) : Control.FrontWindowEnum.None;

                // The editable layer is only taken when a map is in front.
                var editableLayer = frontWindowType == Control.FrontWindowEnum.Map ? Gis.Map(0).EditableLayer : string.Empty;

                AlterControlEnableByRequirements(foundControl, Gis.Selection.BaseTable,
                    frontWindowType, editableLayer, Gis.GetTablesOfFrontWindow());
            }
        }

        private void AlterControlEnableByRequirements(Control control, string layerComparativeName,
                                                      Control.FrontWindowEnum frontWindowType, string editableLayer,
                                                      List<TableInfo> frontwindowTables)
        {
            // Every requirement starts as fulfilled and only the ones the control sets are tested;
            // the control is enabled when all seven hold.
            var fullfillRequiresReadonly = true;
            var fullfillRequiresMappable = true;
            var fullfillRequiresEditable = true;
            var fullfillRequiresSelection = true;
            var fullfillTableInFrontWindow = true;
            var fullfillRequiresTable = true;
            var fullfillRequiresWindow = true;

            if (control.RequiresFrontWindow != Control.FrontWindowEnum.None)
            {
                fullfillRequiresWindow = control.RequiresFrontWindow == frontWindowType;
            }

            if (!string.IsNullOrEmpty(control.RequiresTable))
            {
                // With "*", any open table suffices: RequiresTable "*" and RequiresSelection True
                // with no tables open give fullfillRequiresTable false, so the control is
                // disabled.
                if (control.RequiresTable.IsEqual(RibbonBuilder.AnyTable))
                {
                    fullfillRequiresTable = Gis.NumTables > 0;

                    if (control.RequiresSelection != Control.BoolEnum.None)
                    {
                        fullfillRequiresSelection =
                            (HasSelection && control.RequiresSelection == Control.BoolEnum.True)
                            || (!HasSelection && control.RequiresSelection == Control.BoolEnum.False);
                    }

                    FullFillEditableMappableAndReadOnly(control, editableLayer, string.Empty, null, layerComparativeName, frontwindowTables,
                        ref fullfillRequiresEditable, ref fullfillRequiresMappable, ref fullfillRequiresReadonly, ref fullfillTableInFrontWindow);
                }
                else
                {
                    // A named table must exist and be open, and a required selection must come
                    // from that table.
                    var tableFound = Gis.Table(control.RequiresTable);
                    fullfillRequiresTable = tableFound != null && tableFound.Open;

                    if (control.RequiresSelection != Control.BoolEnum.None)
                    {
                        fullfillRequiresSelection =
                            (HasSelection && control.RequiresSelection == Control.BoolEnum.True
                                && control.RequiresTable.IsEqual(SelectionBaseTable))
                            || (!HasSelection && control.RequiresSelection == Control.BoolEnum.False);
                    }

                    FullFillEditableMappableAndReadOnly(control, editableLayer, control.RequiresTable, tableFound, layerComparativeName, frontwindowTables,
                        ref fullfillRequiresEditable, ref fullfillRequiresMappable, ref fullfillRequiresReadonly, ref fullfillTableInFrontWindow);
                }
            }
            else if (control.RequiresSelection != Control.BoolEnum.None)
            {
                fullfillRequiresSelection =
                    (HasSelection == (control.RequiresSelection == Control.BoolEnum.True))
                    || (!HasSelection == (control.RequiresSelection == Control.BoolEnum.False));

                TableInfo tableFound = null;
                if (HasSelection == (control.RequiresSelection == Control.BoolEnum.True)
                    && SelectionBaseTable.IsNotEmpty())
                {
                    tableFound = Gis.Table(SelectionBaseTable);
                }
                FullFillEditableMappableAndReadOnly(control, editableLayer, SelectionBaseTable, tableFound, layerComparativeName, frontwindowTables,
                        ref fullfillRequiresEditable, ref fullfillRequiresMappable, ref fullfillRequiresReadonly, ref fullfillTableInFrontWindow);
            }
            else
            {
                FullFillEditableMappableAndReadOnly(control, editableLayer, string.Empty, null, layerComparativeName, frontwindowTables,
                        ref fullfillRequiresEditable, ref fullfillRequiresMappable, ref fullfillRequiresReadonly, ref fullfillTableInFrontWindow);
            }

            bool enabled = fullfillRequiresSelection
                        && fullfillRequiresReadonly
                        && fullfillRequiresMappable
                        && fullfillRequiresEditable
                        && fullfillRequiresTable
                        && fullfillRequiresWindow
                        && fullfillTableInFrontWindow;

            // Disabled controls get a tooltip rebuilt with the disabled text; enabled ones keep
            // theirs.
            MapInfoRibbonToolTip tooltip = null;
            if (!enabled)
            {
                tooltip = CreateMIToolTip(control);
            }

            AlterControlEnable(control.Name, enabled, tooltip);
        }

        private void FullFillEditableMappableAndReadOnly(Control control, string editableLayer,
            string baseOrRequiredTableName, TableInfo baseOrRequiredTable,
            string layerComparativeName, List<TableInfo> frontwindowTables,
            ref bool fullfillRequiresEditable, ref bool fullfillRequiresMappable,
            ref bool fullfillRequiresReadonly, ref bool fullfillTableInFrontWindow)
        {
            // Editable True with a selection or table requirement and a comparison name requires
            // the editable layer to be the selection base table or that name; False requires that
            // no layer is editable.
            if (control.RequiresEditable != Control.BoolEnum.None)
            {
                if (control.RequiresEditable == Control.BoolEnum.True)
                {
                    if (((control.RequiresSelection == Control.BoolEnum.True) 
                        || !string.IsNullOrEmpty(control.RequiresTable))
                        && layerComparativeName.IsNotEmpty())
                    {
                        fullfillRequiresEditable = !string.IsNullOrEmpty(editableLayer)
                            && (editableLayer.IsEqual(Gis.Selection.BaseTable)
                                || (editableLayer.IsEqual(layerComparativeName)));
                    }
                    else
                    {
                        fullfillRequiresEditable = !string.IsNullOrEmpty(editableLayer);
                    }
                }
                else
                {
                    fullfillRequiresEditable = string.IsNullOrEmpty(editableLayer)
                            && control.RequiresEditable == Control.BoolEnum.False;
                }
            }

            // Mappable and read-only can only be tested against a known table; without one they
            // stay fulfilled.
            if (control.RequiresMappable != Control.BoolEnum.None)
            {
                if (baseOrRequiredTable != null && baseOrRequiredTableName.IsNotEmpty())
                {
                    fullfillRequiresMappable = baseOrRequiredTable.Open
                                               && baseOrRequiredTable.Mappable == (control.RequiresMappable == Control.BoolEnum.True);
                }
            }
            if (control.RequiresReadOnly != Control.BoolEnum.None)
            {
                if (baseOrRequiredTable != null && baseOrRequiredTableName.IsNotEmpty())
                {
                    fullfillRequiresReadonly = baseOrRequiredTable.Open
                                               && baseOrRequiredTable.Readonly == (control.RequiresReadOnly == Control.BoolEnum.True);
                }
            }
            // For Browser and Map requirements the table, or the selection base table, must appear
            // among the front window's tables.
            if (baseOrRequiredTable != null)
            {
                if (control.RequiresFrontWindow == Control.FrontWindowEnum.Browser
                    || control.RequiresFrontWindow == Control.FrontWindowEnum.Map)
                {
                    fullfillTableInFrontWindow= frontwindowTables
                        .Where(t => t.Name.IsEqual(baseOrRequiredTable.Name) 
                                    || t.Name.IsEqual(Gis.Selection.BaseTable))
                        .Any();
                }
            }
        }

        /// <summary>
        /// Legt den Cursor für ein Werkzeug fest
        /// </summary>
        public void AlterControlCursor(string name, string cursor, string cursorDll)
        {
            // Only tool buttons have a cursor; other controls are ignored.
            var miCtrl = GetMIRibbonControl(name);
            var toolControl = miCtrl as IRibbonToolButtonControl;
            if (toolControl != null)
            {
                toolControl.Cursor = GetCursor(cursor, cursorDll);
            }
        }

        /// <summary>
        /// Wenn die Toleranz verändert wird, wird der Cursor entsprechend darauf abgestimmt.
        /// </summary>
        public void UpdateToleranceCursor(string cursor)
        {
            // The new value is stored first, because GetCursor reads it for every re-applied
            // tolerance cursor.
            ToleranceCursor = cursor;
            // Matches controls whose current or original cursor is the tolerance name and
            // re-applies it, so each MapInfo tool picks up the new cursor.
            var toleranceControls = ControlList
                .Where(c => (!string.IsNullOrEmpty(c.Cursor) && c.Cursor.IsEqual(ToleranceCursorString))
                            || (!string.IsNullOrEmpty(c.OriginalCursor) && c.OriginalCursor.IsEqual(ToleranceCursorString)));
            foreach (var control in toleranceControls)
            {
                AlterControlCursor(control.UniqueName, ToleranceCursorString, control.CursorDLL);
            }
        }

        /// <summary>
        /// Initial value of the tolerance cursor until UpdateToleranceCursor changes it.
        /// </summary>
        private string ToleranceCursor { get; set; } = "309";

        public string GetResourceString(string key, string defaultValue = "")
        {
            // Definitions without resources always return the default; an empty value also counts
            // as missing.
            if (Ribbon.Resources == null)
            {
                return defaultValue;
            }

            var resource = Ribbon.Resources.FirstOrDefault(r => r.Key.IsEqual(key));
            if (resource == null || string.IsNullOrEmpty(resource.Value))
            {
                return defaultValue;
            }
            return resource.Value;
        }

        public void ClearControlList()
        {
            // The next access to ControlList rebuilds it from both definitions.
            _controlList = null;
        }

        public Control.FrontWindowEnum ConvertFrontWindowType(WindowType windowType)
        {
            // BrowseProperty maps to Browser; types without a case, WindowType.Browser among them,
            // yield None.
            switch (windowType)
            {
                case WindowType.Map:
                    return Control.FrontWindowEnum.Map;
                case WindowType.BrowseProperty:
                    return Control.FrontWindowEnum.Browser;
                case WindowType.Layout:
                    return Control.FrontWindowEnum.Layout;
                default:
                    return Control.FrontWindowEnum.None;
            }
        }

        /// <summary>
        /// Prüft ob die Lizenz gültig ist, falls nicht wird eine LicenseInvalidException ausgelöst.
        /// </summary>
        public void CheckRibbonXmlLicense(string addInName)
        {
            // Any failure, including one raised by CheckLicense itself, is replaced by a plain
            // LicenseInvalidException.
            try
            {
                var ribbon = Ribbon;
                if (ribbon.License.IsNull())
                {
                    throw new LicenseInvalidException();
                }
                ribbon.License.CheckLicense(addInName);
            }
            catch (Exception)
            {
                throw new LicenseInvalidException();
            }
        }

        #endregion

        private List<TableInfo> GetFrontwindowTables()
        {
            // No front window id, or 0, gives an empty list.
            if (FrontWindowId.GetValueOrDefault() == 0)
            {
                return new List<TableInfo>();
            }

            List<TableInfo> mapOpenTables = new List<TableInfo>();

            // Map windows give all their tables; a browser gives the one table found through a
            // MapBasic WindowInfo query.
            switch (FrontWindowType)
            {
                case WindowType.Map:
                    mapOpenTables.AddRange(Gis.Map(FrontWindowId.GetValueOrDefault()).Tables);
                    break;
                case WindowType.BrowseProperty:
                    var tableName = Gis.Eval(string.Format("WindowInfo({0}, {1})",
                        FrontWindowId.GetValueOrDefault(), 10), null);
                    mapOpenTables.Add(Gis.Table(tableName));
                    break;
            }

            return mapOpenTables;
        }

        #region Events

        public void MapInfoEvent_TableOpened(object sender, TableEventArgs e)
        {
            // Adds the catalog's table once per alias, so repeated open events do not create
            // duplicates.
            if (TableOpen
                .Any(t => !string.IsNullOrEmpty(t.Alias) && t.Alias.IsEqual(e.TableAlias)) == false)
            {
                var openedTable = MapInfoApplication.Catalog.Tables.FirstOrDefault(t => t.Alias.IsEqual(e.TableAlias));
                if (openedTable != null)
                {
                    TableOpen.Add(openedTable);
                }
            }

            PrintRequirements();
        }

        public void MapInfoEvent_TableClosed(object sender, TableEventArgs e)
        {
            // Closing a table clears it as editable layer, removes it from the front map list and
            // from the open tables.
            if (e != null)
            {
                if (EditableLayer.IsEqual(e.TableAlias))
                {
                    EditableLayer = null;
                }

                if (TableOpenInFrontMapper.Contains(e.TableAlias))
                {
                    TableOpenInFrontMapper.Remove(e.TableAlias);
                }

                var table = TableOpen.FirstOrDefault(t => t.Alias.IsEqual(e.TableAlias));
                if (table != null)
                {
                    TableOpen.Remove(table);
                }
            }

            PrintRequirements();
        }

        public void MapInfoEvent_WorkspacesOpened(object sender, WorkSpaceEventArgs e)
        {
            // Only a workspace path that exists on disk triggers a full state refresh.
            if (string.IsNullOrEmpty(e.Path) || !File.Exists(e.Path))
            {
                return;
            }

            SetCommandDefaults();
        }

        public void MapInfoEvent_CloseAllExecuted(object sender, EventArgs e)
        {
            // After closing everything, the state is read again from MapInfo.
            SetCommandDefaults();
        }

        /// <summary>
        /// Layer names of the front map, filled by FillFrontMapperTables and read by the
        /// Table|FrontWindowMap predicate.
        /// </summary>
        private List<string> TableOpenInFrontMapper { get; } = new List<string>();

        /// <summary>
        /// Open tables, kept current by the table events and read by the table predicates.
        /// </summary>
        private List<ITable> TableOpen { get; } = new List<ITable>();

        /// <summary>
        /// Editable layer per map window id, updated on layer changes and front map changes.
        /// </summary>
        private Dictionary<int, string> EditableLayerInMapper { get; } = new Dictionary<int, string>();

        public void MapInfoEvent_SelectionChanged(object sender, MapInfo.Types.SelectionChangedEventArgs e)
        {
            // A null event or zero rows means no selection.
            SelectionBaseTable = (e?.RowCount > 0) ? e.BaseTable : null;

            PrintRequirements();
        }

        public void MapInfoEvent_LayerUpdated(object sender, LayerEventArgs e)
        {
            if (e.IsGroupLayer)
            {
                return;
            }

            // Only update events are handled; the editable layer is read from MapInfo through
            // layerinfo queries and stored both for the window and as current editable layer.
            if (e != null && e.EventType == LayerEventTypes.Update)
            {
                int windowId = e.WindowInfo.WindowId;
                if (MapInfoApplication.EvalMapBasicCommand(string.Format("layerinfo({0},{1},2)", windowId, e.LayerNumber)) == "T")
                {
                    string editableLayerName = MapInfoApplication.EvalMapBasicCommand(string.Format("layerinfo({0},{1},1)", windowId, e.LayerNumber));
                    if (EditableLayerInMapper.ContainsKey(windowId))
                    {
                        EditableLayerInMapper[windowId] = editableLayerName;
                    }
                    else
                    {
                        EditableLayerInMapper.Add(windowId, editableLayerName);
                    }
                    EditableLayer = editableLayerName;
                }
                else if (MapInfoApplication.EvalMapBasicCommand(string.Format("MapperInfo({0}, 10)", windowId)) == "-1")
                {
                    EditableLayerInMapper.Remove(windowId);
                    EditableLayer = null;
                }

                PrintRequirements();
            }
        }

        public void MapInfoEvent_FrontWindowChanged(object sender, IWindowInfo e)
        {
            // A null window clears type, id and the front map layer list.
            if (e != null)
            {
                FrontWindowType = e.WindowType;
                FrontWindowId = e.WindowId;

                // Runs after FrontWindowType is set, because FillFrontMapperTables only fills for
                // map windows.
                FillFrontMapperTables(e);
            }
            else
            {
                FrontWindowType = null;
                FrontWindowId = null;
                TableOpenInFrontMapper.Clear();
            }

            PrintRequirements();
        }

        private void PrintRequirements()
        {
        }

        #endregion

        /// <summary>
        /// Arguments of CommandEvent: FunctionName carries the command parameter, such as
        /// "MySub(a,b)" or a "RunCommand:" string.
        /// </summary>
        public class CommandEventArgs : EventArgs
        {
            public CmdControlInfo ControlInfo { get; set; }

            public string FunctionName { get; set; }

            public CommandEventArgs(CmdControlInfo controlInfo, string funcName)
            {
                ControlInfo = controlInfo;
                FunctionName = funcName;
            }
        }

        public delegate void CommandEventHandler(object sender, CommandEventArgs e);

        private void FillFrontMapperTables(IWindowInfo e)
        {
            // Only a free-standing, non-reparented map window is scanned; any other front window
            // clears the per-window editable layers and the current one.
            if (e != null && !e.IsEmbedded && !e.IsReparented && FrontWindowType == WindowType.Map)
            {
                EditableLayer = null;
                var windowId = e.WindowId;

                // If the layer count cannot be parsed, the method returns with EditableLayer null
                // and the previous front map list unchanged.
                string layerCountString = MapInfoApplication.EvalMapBasicCommand(string.Format("mapperinfo({0},9)", windowId));
                short layerCount;
                if (!short.TryParse(layerCountString, out layerCount))
                {
                    return;
                }

                // Layer indices run from 0 up to and including the reported count; the front map
                // list is cleared and then holds each layer name of this map, and the last layer
                // answering "T" becomes the editable layer.
                TableOpenInFrontMapper.Clear();
                for (int i = 0; i <= layerCount; i++)
                {
                    string layerNameString = MapInfoApplication.EvalMapBasicCommand(string.Format("layerinfo({0},{1},1)", windowId, i));
                    TableOpenInFrontMapper.Add(layerNameString);

                    if (MapInfoApplication.EvalMapBasicCommand(string.Format("layerinfo({0},{1},2)", windowId, i)) == "T")
                    {
                        if (EditableLayerInMapper.ContainsKey(windowId))
                        {
                            EditableLayerInMapper[windowId] = layerNameString;
                        }
                        else
                        {
                            EditableLayerInMapper.Add(windowId, layerNameString);
                        }
                        EditableLayer = layerNameString;
                    }
                }
            }
            else
            {
                EditableLayerInMapper.Clear();
                EditableLayer = null;
            }
        }

        #region ControlRequirements Check.
        private void PrepareCommandDefaults()
        {
            // Only the selection is read here; the rest of the state is set by SetCommandDefaults
            // after the build.
            if (MapInfoApplication.Catalog.SelectionCount() > 0)
            {
                var baseTable = MapInfoApplication.Catalog.SelectionBaseTable();
                if (baseTable != null)
                {
                    SelectionBaseTable = baseTable.Alias;
                }
            }

            PrintRequirements();
        }

        public void SetCommandDefaults()
        {
            // Reads the whole context from MapInfo: front document window, selection base table
            // and open tables, replacing the current values.
            FrontWindowType = null;

            var frontWindow = MapInfoApplication.DockingManager.FrontDocumentWindow;
            if (frontWindow != null)
            {
                FrontWindowType = frontWindow.WindowType;
                FrontWindowId = frontWindow.WindowId;
                FillFrontMapperTables(frontWindow);
            }

            SelectionBaseTable = null;
            if (MapInfoApplication.Catalog.SelectionCount() > 0)
            {
                var baseTable = MapInfoApplication.Catalog.SelectionBaseTable();
                if (baseTable != null)
                {
                    SelectionBaseTable = baseTable.Alias;
                }
            }

            // The open table list is rebuilt from the catalog, discarding entries from earlier
            // events.
            TableOpen.Clear();
            if (MapInfoApplication.Catalog.Tables.Count > 0)
            {
                TableOpen.AddRange(MapInfoApplication.Catalog.Tables);
            }

            PrintRequirements();
        }

        #endregion
    }
}
