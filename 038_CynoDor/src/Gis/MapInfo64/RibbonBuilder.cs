/*
 * Builds the MapInfo Pro user interface of an add-in from a ribbon description read from a
 * resource file: backstage About and option entries, ribbon tabs and groups, context menus and the
 * map mini toolbar. The description is loaded lazily by the Ribbon property, and XmlVersion
 * chooses the version 1 or version 2 loader. CreateRibbons walks the description in a fixed order
 * between PrepareCommandDefaults and SetCommandDefaults. Each section creates or reuses the
 * matching MapInfo container and passes its XML controls to AddChildren, which feeds
 * InsertControl; InsertControl creates a control, sets its state, tooltip and help id, runs a
 * type-specific modifier and recurses into child controls. Tab and group failures are rethrown
 * with the element name, while control and icon failures are reported through ErrorHandler instead
 * of being rethrown.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using CynoDor.Gis.MapInfo64.Misc;
using CynoDor.Gis.MapInfo64.Serializer;
using MapInfo.Events;
using MapInfo.Types;

namespace CynoDor.Gis.MapInfo64
{
    public partial class RibbonBuilder
    {
        #region VARIABLES
        public const string AnyTable = "*";
        public const string AppMapInfo = "MapInfo";
        #endregion VARIABLES

        #region HIGHLIGHTED MEMBERS
        /// <summary>
        /// Raised through OnCommandEvent; with no subscribers, raising it does nothing.
        /// </summary>
        public event CommandEventHandler CommandEvent;

        /// <summary>
        /// Set in the constructor from the loaded ribbon's ApplicationInfo, or from a new empty
        /// instance when the file has none, so it is not null right after construction.
        /// </summary>
        public SerializerV2.CynoDor.Gis.MapInfo64.Serializer.ApplicationInfo AppInfo { get; set; }

        /// <summary>
        /// Cache for the Ribbon property; it stays null until the first read, which already happens
        /// in the constructor.
        /// </summary>
        private Serializer.Ribbon _Ribbon = null;
        /// <summary>
        /// Cache for ApplicationRibbon, filled by its own load call independently of _Ribbon.
        /// </summary>
        private Serializer.Ribbon _applicationRibbon = null;

        private List<MapInfo.Types.IMapInfoControl> _miControlList = null;
        /// <summary>
        /// Custom control placed on the About backstage tab when an About user control is supplied;
        /// it stays null otherwise.
        /// </summary>
        private MapInfo.Types.IRibbonCustomControl AddinAboutSection = null;
        /// <summary>
        /// Option button from CreateBackStageTabs; each call overwrites it, so after several option
        /// controls it holds the last one added.
        /// </summary>
        private MapInfo.Types.IRibbonButtonControl AddInOption = null;
        private List<Serializer.Control> _controlList = null;
        private MapInfoGis _gis = null;
        private ResourceReader _resourceReader;
        private const string ToleranceCursorString = "tolerancecursor";

        #region FUNCs
        protected void OnCommandEvent(CommandEventArgs e)
        {
            // Copying the delegate first means a handler removed between the null check and the
            // call cannot cause a NullReferenceException.
            var handler = CommandEvent;
            if (handler != null) handler(this, e);
        }
        #endregion

        #region CONSTRUCTORS
        /// <summary>
        /// Only stores settings and loads the description; nothing is added to MapInfo until
        /// CreateRibbons or one of the public insert methods is called.
        /// </summary>
        public RibbonBuilder(MapInfo.Types.IMapInfoPro mapInfoApplication, MapInfo.Types.IMapBasicApplication mbApplication, string addInName, string resourceFilePath, string mapBasicAddInName, string resourceDefaultNameSpace = null, System.Windows.FrameworkElement aboutUserControl = null, string xmlVersion = "2.0")
        {
            MapInfoApplication = mapInfoApplication;
            MapBasicApplication = mbApplication;
            AddInName = addInName;
            MapBasicAddInName = mapBasicAddInName;
            ResourceFilePath = resourceFilePath;
            ResourceDefaultNameSpace = resourceDefaultNameSpace;
            AboutUserControl = aboutUserControl;
            XmlVersion = xmlVersion;

            // Reading Ribbon here triggers the file load, so every assignment above must come
            // first; a missing or invalid file makes construction fail.
            AppInfo = this.Ribbon.ApplicationInfo ?? new SerializerV2.CynoDor.Gis.MapInfo64.Serializer.ApplicationInfo();
        }
        #endregion CONSTRUCTORS

        #region PROPERTIES
        /// <summary>
        /// Exactly "1.0" selects the version 1 loader, whose result is wrapped into
        /// Serializer.Ribbon; any other value, including null, uses the version 2 loader.
        /// </summary>
        public string XmlVersion { get; set; }
        private MapInfo.Types.IMapInfoPro MapInfoApplication { get; set; }
        private MapInfo.Types.IMapBasicApplication MapBasicApplication { get; set; }
        private string AddInName { get; set; }
        private string MapBasicAddInName { get; set; }
        private string ResourceFilePath { get; set; }
        private string ResourceFileParentPath
        {
            // Parent is null for a root path, so this yields null there; a path ending in
            // \Addin\ribbon.xml gives the full path of the Addin folder.
            get { return new DirectoryInfo(ResourceFilePath).Parent?.FullName; }
        }
        private string ResourceDefaultNameSpace { get; set; }
        private FrameworkElement AboutUserControl { get; set; }

        private Serializer.Ribbon Ribbon
        {
            // Loaded once on first access and cached, so later changes to XmlVersion or the path
            // do not reload it.
            get { return _Ribbon ?? (_Ribbon =
                                    (XmlVersion == "1.0")
                                    ? new Serializer.Ribbon(SerializerV1.Ribbon.Load(ResourceFilePath, ResourceDefaultNameSpace)) // V1
                                    : Serializer.Ribbon.Load(ResourceFilePath, ResourceDefaultNameSpace, null) // V2
                                    ); }
        }

        public Serializer.Ribbon ApplicationRibbon
        {
            // Same loading rule as Ribbon but with its own cache, so the first read performs a
            // separate load of the resource file.
            get { return _applicationRibbon ?? (_applicationRibbon =
                                    (XmlVersion == "1.0")
                                    ? new Serializer.Ribbon(SerializerV1.Ribbon.Load(ResourceFilePath, ResourceDefaultNameSpace)) // V1
                                    : Serializer.Ribbon.Load(ResourceFilePath, ResourceDefaultNameSpace, null) // V2
                                    ); }
        }


        private IEnumerable<MapInfo.Types.IMapInfoControl> MiControlList
        {
            // Built once by GetMIControls on first read and reused afterwards.
            get { return _miControlList ??
                (_miControlList = GetMIControls()); }
        }

        private string AboutSectionName
        {
            // For AddInName "Sample" this gives "SampleAddInSection", the name under which the
            // About content is added.
            get { return AddInName + "AddInSection"; }
        }
        private string OptionGroupName
        {
            // Group name shared by every option button this instance adds to the backstage option
            // tab.
            get { return AddInName + "OptionGroup"; }
        }
        private List<Serializer.Control> ControlList
        {
            // Built once by GetControls on first read and reused afterwards.
            get { return _controlList ??
                (_controlList = GetControls()); }
        }

        private List<System.Windows.Controls.Control> WindowsControlList { get; set; } = new List<System.Windows.Controls.Control>();

        private MapInfoGis Gis
        {
            // Created on first use around the MapInfo application passed to the constructor.
            get { return _gis ?? (_gis = new MapInfoGis(MapInfoApplication)); }
        }
        private bool HasSelection
        {
            // A selection counts as present only when SelectionBaseTable holds a non-empty name.
            get { return !string.IsNullOrEmpty(SelectionBaseTable); }
        }
        private bool SelectionEditable
        {
            get
            {
                // Without a selection this is false; otherwise the selected table name is compared
                // with EditableLayer through IsEqual.
                if (HasSelection)
                    return EditableLayer.IsEqual(SelectionBaseTable, true);
                else
                    return false;
            }
        }
        private string SelectionBaseTable { get; set; }
        private bool HasEditableLayer
        {
            get { return !string.IsNullOrEmpty(EditableLayer); }
        }
        private string EditableLayer { get; set; }
        #region BeforeEnable
        private WindowType? FrontWindowType { get; set; }
        private int? FrontWindowId { get; set; }
        private List<string> TableOpenInFrontMapper { get; } = new List<string>();
        private List<MapInfo.Types.Data.ITable> TableOpen { get; } = new List<MapInfo.Types.Data.ITable>();
        private Dictionary<int, string> EditableLayerInMapper { get; } = new Dictionary<int, string>();
        #endregion BeforeEnable
        #endregion PROPERTIES

        #region MEMBERS
        #region PUBLIC MEMBERS
        /// <summary>
        /// Runs the whole build on the cached Ribbon. PrepareCommandDefaults runs before any
        /// control is inserted, and SetCommandDefaults runs after all sections.
        /// </summary>
        public void CreateRibbons()
        {
            #region PREPARE SOME DEFAULTS
            PrepareCommandDefaults();
            #endregion PREPARE DEFAULTS

            #region LOAD XML TO MAPINFO
            var ribXml = Ribbon;

            #region BACKSTAGE TABS

            CreateBackStageTabs(ribXml);

            #endregion BACKSTAGE

            #region RIBBON TABS

            CreateRibbonTabs(ribXml);

            #endregion RIBBON TABS

            #region CONTEXT MENUS

            CreateContextMenus(ribXml);

            #endregion CONTEXT MENUS

            #region MINI TOOLBARS

            CreateMiniToolbars(ribXml);

            #endregion MINI TOOLBARS

            #endregion LOAD XML TO MAPINFO

            #region FINALLY

            SetCommandDefaults();

            #endregion FINALLY
        }

        private void CreateMiniToolbars(Serializer.Ribbon ribbonXml)
        {
            #region INSERT MINI TOOLBARS

            // A null argument falls back to the cached Ribbon, as in the other section builders.
            if (ribbonXml.IsNull()) ribbonXml = this.Ribbon;

            if (ribbonXml.MapMiniToolBar.IsNotNull())
            {
                // Passing a null control makes the public overload take the whole MapMiniToolBar
                // control list.
                CreateMiniToolbars(null, ribbonXml);
            }
            #endregion INSERT MINI TOOLBARS
        }

        /// <summary>
        /// A non-null control is added alone; otherwise the MapMiniToolBar controls are used, and
        /// when that entry is missing the empty list makes AddChildren return 0 without adding
        /// anything.
        /// </summary>
        public void CreateMiniToolbars(Serializer.Control control, Serializer.Ribbon ribbonXml)
        {
            var contrList = new List<Serializer.Control>();
            if (control != null)
            {
                contrList.Add(control);
            }
            else if (ribbonXml.MapMiniToolBar.IsNotNull())
            {
                contrList = ribbonXml.MapMiniToolBar.Controls;
            }
            AddChildren(MapInfoApplication.ContextMenus.MapMiniToolBar, contrList);
        }

        private void CreateContextMenus(Serializer.Ribbon ribbonXml)
        {
            #region INSERT CONTEXT MENUS

            if (ribbonXml.IsNull())
                ribbonXml = this.Ribbon;

            if (ribbonXml.ContextMenus.IsNotNull())
            {
                foreach (var contextMenu in ribbonXml.ContextMenus)
                {
                    // Each XML menu is passed as menuXml, so its own Name selects the MapInfo menu
                    // and all its controls are added.
                    CreateContextMenus(null, contextMenu.Name, contextMenu);
                }
            }

            #endregion
        }

        /// <summary>
        /// Works in two modes. With menuXml, its Name selects the menu and all its controls are
        /// added; without it, parentscontext names the menu and only the single control is added.
        /// The name must match a ContextMenuId member, or Enum.Parse throws.
        /// </summary>
        public void CreateContextMenus(Serializer.Control control, string parentscontext, Serializer.ContextMenu menuXml)
        {
            List<Serializer.Control> list = new List<Serializer.Control>();
            if (menuXml.IsNull())
                list.Add(control);
            ContextMenuId cntName = !menuXml.IsNull() ? (ContextMenuId)Enum.Parse(typeof(ContextMenuId), menuXml.Name) : (ContextMenuId)Enum.Parse(typeof(ContextMenuId), parentscontext);
            // A menu that MapInfo does not return is skipped without error.
            IContextMenu contextMenu = MapInfoApplication.ContextMenus.GetContextMenu(cntName);
            if (contextMenu.IsNotNull())
            {
                AddChildren((IControlGroup)contextMenu, (!menuXml.IsNull() ? menuXml.Controls : list));
            }
        }

        #region TABS

        private void CreateBackStageTabs(Serializer.Ribbon ribbonXml)
        {
            #region INSERT BACKSTAGE TABS

            if (ribbonXml.IsNull())
                ribbonXml = this.Ribbon;

            // The About entry is added only when a WPF element was passed to the constructor.
            if (AboutUserControl.IsNotNull())
            {
                IBackStageTabItem aboutTab = MapInfoApplication.BackStage.GetBackStageTab(BackStageTabs.About);
                AddinAboutSection = aboutTab.Controls.Add(AboutSectionName, AddInName, ControlType.Custom)
                                            as IRibbonCustomControl;
                var aboutCtrl = AddinAboutSection;

                // The WPF element is converted to an add-in contract and wrapped for MapInfo; if
                // the added control is not a custom control, the cast yields null and no content
                // is set.
                aboutCtrl
                 ?.SetContent(
                             new MapInfo.Types.NativeHandleContractInsulator(System.AddIn.Pipeline.FrameworkElementAdapters.ViewToContractAdapter(AboutUserControl)));
            }

            // Fetched once here and passed to every option control below, so it is not looked up
            // again for each one.
            IBackStageOptionTab optTab = MapInfoApplication.BackStage.GetBackStageOptionTab();

            if (ribbonXml.BackStageOptionTab.IsNotNull())
            {
                foreach (var control in ribbonXml.BackStageOptionTab.Controls)
                {
                    CreateBackStageTabs(control, optTab);
                }
            }

            #endregion
        }
        /// <summary>
        /// When optTab is null, the option tab is fetched here; a null control adds nothing. The
        /// button goes into OptionGroupName and is registered under MapBasicAddInName when that is
        /// set, otherwise under AddInName.
        /// </summary>
        public void CreateBackStageTabs(Serializer.Control control, IBackStageOptionTab optTab)
        {
            IBackStageOptionTab tab = optTab ?? MapInfoApplication.BackStage.GetBackStageOptionTab();

            if (control.IsNotNull())
            {
                this.AddInOption = tab.AddOption(
                                                    OptionGroupName,
                                                    control.UniqueName,
                                                    control.Caption,
                                                    MapBasicAddInName ?? AddInName,
                                                    ControlType.Button) as IRibbonButtonControl;
                // Each icon has its own try block, so a bad small icon does not prevent the large
                // icon, the tooltip or the help id from being set.
                try
                {
                    ((IImageControl)this.AddInOption).SmallIcon = GetUri(control.SmallIconName, control.IconDLL);
                }
                catch (Exception ex)
                {
                    CynoDor.Gis.MapInfo64.Error.ErrorHandler.Write(ex);
                }
                try
                {
                    ((IImageControl)this.AddInOption).LargeIcon = GetUri(control.LargeIconName, control.IconDLL);
                }
                catch (Exception ex)
                {
                    CynoDor.Gis.MapInfo64.Error.ErrorHandler.Write(ex);
                }
                // Command wiring, tooltip and help id are applied even when setting an icon
                // failed.
                ModifyCommandControl(AddInOption, control);
                ((IControl)AddInOption).ToolTip = CreateMIToolTip(control);
                ((IMapInfoControl)AddInOption).ContextHelpIdentifier = control.HelpId;
            }
        }
        private void CreateRibbonTabs(Serializer.Ribbon ribbonXml)
        {
            #region INSERT RIBBON TABS

            if (ribbonXml.IsNull())
                ribbonXml = this.Ribbon;

            // Tabs are processed in XML order; because InsertRibbonTab rethrows, a failure in one
            // tab stops all later tabs.
            foreach (var tabXml in ribbonXml.Tabs)
            {
                InsertRibbonTab(tabXml);
            }

            #endregion
        }
        /// <summary>
        /// Reuses an existing MapInfo tab with the same unique name and updates only its caption
        /// and visibility, or inserts a new tab; then its groups are merged in. Any failure is
        /// rethrown, wrapped with the highlighted tab name.
        /// </summary>
        public void InsertRibbonTab(Tab ribTab)
        {
            #region INSERT RIBBON TAB

            try
            {
                IRibbonTab miTab = GetMIRibbonTab(ribTab.UniqueName);

                if (miTab.IsNotNull())
                {
                    // An existing caption is replaced only when MapInfo reports one and the XML
                    // caption is non-empty and different; the new text is upper-cased. The
                    // comparison uses the XML text before upper-casing, so "Home" against an
                    // existing "HOME" still assigns "HOME" again.
                    if (miTab.Caption != null)
                        if ((miTab.Caption != ribTab.Caption) &&
                            !string.IsNullOrEmpty(ribTab.Caption))
                            miTab.Caption = ribTab.Caption?.ToUpper();

                    if (miTab.Visible != ribTab.Visible)
                        miTab.Visible = ribTab.Visible;

                }
                else
                {
                    int tabIndex = GetIndex(ribTab.Index, MapInfoApplication.Ribbon.Tabs.Count);
                    miTab = MapInfoApplication.Ribbon.Tabs.Insert(tabIndex, ribTab.UniqueName, ribTab.Caption?.ToUpper());
                    // Key tip, visibility and tooltip are set here for a new tab; an existing tab
                    // keeps its own key tip and tooltip.
                    miTab.KeyTip = ribTab.KeyTip;
                    miTab.Visible = ribTab.Visible;
                    miTab.ToolTip = CreateMIToolTip(ribTab);
                }

                // Groups are merged whether the tab was found or newly inserted.
                if (ribTab.Groups.IsNotNull())
                {
                    foreach (var ribGroup in ribTab.Groups)
                    {
                        InsertRibbonGroup(ribGroup, miTab);
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error in RibbonTab " + ribTab.Name.Highlight(), ex);
            }
            #endregion
        }
        /// <summary>
        /// Merges one XML group into miTab and does nothing when miTab is null. An existing group
        /// is matched by Name, while a new group is inserted under UniqueName. Failures are
        /// rethrown with the group name.
        /// </summary>
        public void InsertRibbonGroup(Serializer.Group ribGroup, IRibbonTab miTab)
        {
            #region INSERT RIBBON GROUP

            try
            {
                if (miTab.IsNotNull())
                {
                    var miGrp = miTab.Groups.FirstOrDefault(sp => sp.Name.Equals(ribGroup.Name));
                    if (miGrp != null)
                    {
                        // Unlike tab captions, group captions are not upper-cased.
                        if (miGrp.Caption != ribGroup.Caption && !string.IsNullOrEmpty(ribGroup.Caption))
                            miGrp.Caption = ribGroup.Caption;

                        if (miGrp.Visible != ribGroup.Visible)
                            miGrp.Visible = ribGroup.Visible;
                    }
                    else
                    {
                        int tGroupIndex = GetIndex(ribGroup.Index, miTab.Groups.Count);
                        miGrp = miTab.Groups.Insert(tGroupIndex, ribGroup.UniqueName, ribGroup.Caption);
                        miGrp.KeyTip = ribGroup.KeyTip;
                        miGrp.Visible = ribGroup.Visible;
                        miGrp.ToolTip = CreateMIToolTip(ribGroup);
                        // Every newly inserted group has its launcher hidden.
                        miGrp.IsLauncherVisible = false;
                        try
                        {
                            // The collapsed image is set only when a small icon name is given; an
                            // icon that cannot be resolved is logged, and the group is kept.
                            if (!string.IsNullOrEmpty(ribGroup.SmallIconName))
                                miGrp.CollapsedImage = GetUri(ribGroup.SmallIconName, ribGroup.IconDLL);
                        }
                        catch (Exception ex)
                        {
                            CynoDor.Gis.MapInfo64.Error.ErrorHandler.Write(ex);
                        }
                    }
                    // Children are added to existing and new groups alike.
                    if (ribGroup.Controls.IsNotNull())
                        AddChildren(miGrp, ribGroup.Controls);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error in RibbonGroup " + ribGroup.Name.Highlight(), ex);
            }
            #endregion
        }
        #endregion
        /// <summary>
        /// Inserts a roxml control into a MapInfo (MI) control group (tool/ribbon/context memu/control gallery)
        /// </summary>
        /// <param name="controls">parent control collection</param>
        /// <param name="control">roxml control</param>
        /// <returns>the value returned when modifying a button, tool button or check box, otherwise 0</returns>
        public int InsertControl(MapInfo.Types.IMapInfoControlCollection controls, Serializer.Control control)
        {
            // Stays 0 unless the button, tool button or check box modifier returns a value; it is
            // also returned unchanged when an exception is caught below.
            int newIdx = 0;

            #region NEW CONTROLS - INSERT & MODIFY

            try
            {
                var ctrl = GetInsertControl(controls, control);
                // A control with any require flag starts enabled, whatever its XML Enabled value
                // says; the XML value is used only with RequireFlagsEnum.None.
                ctrl.Enabled = (control.RequireFlags == Serializer.Control.RequireFlagsEnum.None) ? control.Enabled : true;
                ctrl.Visible = control.Visible;
                // File and Menu controls get the simple tooltip, the four types listed below get
                // none, and every other XML type gets the full MapInfo tooltip.
                switch (control.Type)
                {
                    case Serializer.Control.TypeEnum.File:
                    case Serializer.Control.TypeEnum.Menu:
                        ctrl.ToolTip = CreateSimpleToolTip(control);
                        break;
                    case Serializer.Control.TypeEnum.Advanced:
                    case Serializer.Control.TypeEnum.Toolbar:
                    case Serializer.Control.TypeEnum.FtaButton:
                    case Serializer.Control.TypeEnum.BackStageSeparator:
                        break;
                    default:
                        ctrl.ToolTip = CreateMIToolTip(control);
                        break;
                }
                // A help id of zero or less leaves the control's context help unset.
                if (control.HelpId > 0)
                    ctrl.ContextHelpIdentifier = control.HelpId;

                // MODIFY CONTROLS
                switch (ctrl.ControlType)
                {
                    // This dispatch uses the MapInfo type of the created control, not the XML
                    // type; only the Button, ToolButton and CheckBox branches set the returned
                    // value.
                    case MapInfo.Types.ControlType.Button:
                        newIdx = ModifyButton(ctrl as MapInfo.Types.IRibbonButtonControl, control);
                        break;
                    case MapInfo.Types.ControlType.ToolButton:
                        newIdx = ModifyToolButton(ctrl as MapInfo.Types.IRibbonToolButtonControl, control);
                        break;
                    case MapInfo.Types.ControlType.ContextMenuItem:
                        ModifyContextMenuItem(ctrl as MapInfo.Types.IContextMenuMenuItem, control);
                        break;
                    case MapInfo.Types.ControlType.DropDown:
                        ModifyDropDownButton(ctrl as MapInfo.Types.IRibbonDropDownControl, control);
                        // Drop-down and split buttons also get container handling after their own
                        // modifier.
                        ModifyContainerButton(ctrl as MapInfo.Types.IControlGroup, control);
                        break;
                    case MapInfo.Types.ControlType.Split:
                        ModifySplitButton(ctrl as MapInfo.Types.IRibbonSplitControl, control);
                        ModifyContainerButton(ctrl as MapInfo.Types.IControlGroup, control);
                        break;
                    case MapInfo.Types.ControlType.Separator:
                        ModifyDropDownMenuGroup(ctrl as MapInfo.Types.IRibbonDropDownControl, control);
                        break;
                    case MapInfo.Types.ControlType.Gallery:
                        {
                            var gallery = ctrl as MapInfo.Types.IRibbonGalleryControl;
                            // Each new gallery gets one empty filter, and the filter index 0 added
                            // to gallery groups below refers to that first filter.
                            if (ctrl is MapInfo.Types.IRibbonGalleryControl)
                                gallery.AddFilter("");
                        }
                        break;
                    case MapInfo.Types.ControlType.GalleryGroup:
                        {
                            var gGroup = ctrl as MapInfo.Types.IRibbonGalleryGroup;
                            // Ties the group to filter 0 of its gallery.
                            if (ctrl is MapInfo.Types.IRibbonGalleryGroup)
                                gGroup.FilterIndex.Add(0);
                        }
                        break;
                    case MapInfo.Types.ControlType.WrapPanel:
                        ModifyWrapPanel(ctrl as MapInfo.Types.IWrapPanel, control);
                        break;
                    case MapInfo.Types.ControlType.StackPanel:
                        ModifyStackPanel(ctrl as MapInfo.Types.IStackPanel, control);
                        break;
                    case MapInfo.Types.ControlType.CheckBox:
                        newIdx = ModifyCheckBox(ctrl as MapInfo.Types.IRibbonCheckBox, control);
                        break;
                }

                // Gallery children go into its MenuItems; any other control's children go into
                // Controls, and a control that is not a group gives a null parent, so AddChildren
                // returns 0.
                if (ctrl is MapInfo.Types.IRibbonGalleryControl)
                {
                    AddChildren(ctrl as MapInfo.Types.IRibbonGalleryControl, control.Controls);
                }
                else
                {
                    AddChildren(ctrl as MapInfo.Types.IControlGroup, control.Controls);
                }
            }
            catch (Exception ex)
            {
                // The error is shown and not rethrown, so the caller still receives newIdx.
                CynoDor.Gis.MapInfo64.Error.ErrorHandler.Show(ex);
            }

            #endregion NEW CONTROLS - INSERT & MODIFY

            return newIdx;
        }

        #region Add Children
        /// <summary>
        /// Null or empty input returns 0 without touching the parent; otherwise the collection
        /// overload does the work.
        /// </summary>
        public int AddChildren(MapInfo.Types.IControlGroup miParent, List<Serializer.Control> children)
        {
            if (miParent != null && children != null && children.Count > 0)
                return AddChildren(miParent.Controls, children);
            return 0;
        }
        /// <summary>
        /// Gallery variant that adds children to MenuItems instead of Controls.
        /// </summary>
        private int AddChildren(MapInfo.Types.IRibbonGalleryControl miParent, List<Serializer.Control> children)
        {
            if (miParent != null && children != null && children.Count > 0)
                return AddChildren(miParent.MenuItems, children);
            return 0;
        }
        /// <summary>
        /// Adds a single control under miParent. It returns 0 when either argument is null, when
        /// the control's UniqueName is empty, or when miParent is not a control group, because the
        /// cast then yields null.
        /// </summary>
        public int AddChildren(MapInfo.Types.IMapInfoControl miParent, Serializer.Control ctrl)
        {
            if (miParent != null && ctrl != null)
            {
                if (ctrl.UniqueName.IsEmpty())
                    return 0;

                var children = new List<Serializer.Control> { ctrl };
                return AddChildren(miParent as MapInfo.Types.IControlGroup, children);
            }
            return 0;
        }
        #endregion
        #endregion
        #endregion
        #endregion
    }
}
