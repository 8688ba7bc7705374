/*
 * Finds add-in ribbon controls by name, applies serialized control settings to live MapInfo ribbon
 * and context-menu controls, and exports MapInfo's current ribbon to a file. Lookup walks the
 * ApplicationRibbon tabs and groups, then recurses depth-first through child controls, comparing
 * each name after qualifying it with AddInName. Each Modify method takes a live control and its
 * Serializer.Control description, and the serialized values are written onto the live control.
 * Most of them begin with ModifyCommandControl, then ModifyImageControl, and return the command or
 * tool id read back from the live control. SaveRibbons reads MapInfo's main tabs, selected
 * contextual tabs, every ContextMenuId menu and the map mini toolbar. It turns each live control
 * into a Serializer.Control through GetControl(miControl, index, parentName, tabName), which gets
 * icon names and tooltips from two lazily created resource readers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CynoDor.Gis.MapInfo64.Command;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows;

using MapInfo.Types;
using System.IO;
using CynoDor.Gis.MapInfo64.Serializer;
using CynoDor.Gis.MapInfo64.Error;
using CynoDor.Gis.MapInfo64.Extensions;
using CynoDor.Gis.MapInfo64.Contracts;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
    public partial class RibbonBuilder
    {
        #region Public functions

        /// <summary>
        /// The lookup goes through GetControl, so when a name occurs in several groups, the first
        /// match in tab and group order decides the answer.
        /// </summary>
        public bool IsMapInfoControl(IMapInfoControl mapInfoControl)
        {
            var ctrl = GetControl(mapInfoControl);
            return ctrl == null ? true : ctrl.IsMapInfoControl; // nicht im Ribbon abgespeichert isMapInfoControl == true
        }

        /// <summary>
        /// Uses the same search as GetControl, so true means some group in ApplicationRibbon holds
        /// a control whose qualified name matches.
        /// </summary>
        public bool ContainsControl(IMapInfoControl mapInfoControl)
        {
            return GetControl(mapInfoControl) != null;
        }

        /// <summary>
        /// Tabs and groups are searched in order, and each group's children go to the recursive
        /// overload; the first hit is returned, and null means no group holds the name.
        /// </summary>
        public IMiXml GetControl(IMapInfoControl mapInfoControl)
        {
            foreach (var tab in ApplicationRibbon.Tabs)
            {
                foreach (var group in tab.Groups)
                {
                    var ret = GetControl(group.Children, mapInfoControl);
                    if (ret != null)
                    {
                        return ret;
                    }
                }
            }

            return null;
        }

        #endregion // Public functions

        #region Private Functions

        /// <summary>
        /// Depth-first: each child's own qualified name is tested before its children are searched,
        /// so a matching parent is returned ahead of any matching descendant. Names are qualified
        /// with GetUniqueName(child.Name, AddInName) before the IsEqual comparison with
        /// mapInfoControl.Name.
        /// </summary>
        IMiXml GetControl(IEnumerable<IMiXml> children, IMapInfoControl mapInfoControl)
        {
            // Leaf controls can have no child list; returning null lets the caller carry on with
            // the next sibling.
            if (children == null)
            {
                return null;
            }

            foreach (var child in children)
            {
                // Null entries are skipped so that one gap in the list doesn't end the search.
                if (child == null)
                {
                    continue;
                }

                if (GetUniqueName(child.Name, AddInName).IsEqual(mapInfoControl.Name, true))
                {
                    return child;
                }

                var childCtrl = GetControl(child.Children, mapInfoControl);

                if (childCtrl != null)
                {
                    return childCtrl;
                }
            }

            return null;
        }

        /// <summary>
        /// Writes fixed icon file names into the description before resolving them, so the
        /// description's own SmallIconName and LargeIconName are replaced. Each step has its own
        /// try block, so if one icon fails the others are still applied. Every failure is logged to
        /// ErrorHandler as a RibbonControlException.
        /// </summary>
        void ModifyRibbonMenuItemImageControl(IImageControl miCtrl, Serializer.Control control)
        {
            try
            {
                // The description is changed in place, so any later reader of control sees these
                // fixed names and not the configured ones.
                control.SmallIconName = "ribbonbutton_16x16.png";
                miCtrl.SmallIcon = GetUri(control.SmallIconName, control.IconDll);
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
            }

            try
            {
                control.LargeIconName = "ribbonbutton_32x32.png";
                miCtrl.LargeIcon = GetUri(control.LargeIconName, control.IconDll);
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
            }

            try
            {
                // Only required for modifcation or shared controls
                // All other icons must be defined by name
                if (control.IsLarge != null && control.HasIsLarge)
                {
                    // IsLarge is applied only when the description both carries a value and
                    // reports HasIsLarge; otherwise the live size stays as it is.
                    miCtrl.IsLarge = control.IsLarge.GetValueOrDefault();
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
            }
        }

        /// <summary>
        /// Keeps the description's own icon names and touches an icon only when its name is
        /// non-empty and GetUri resolves it, so empty names or unresolved URIs leave the current
        /// icon in place. Steps fail independently and are logged.
        /// </summary>
        void ModifyImageControl(IImageControl miCtrl, Serializer.Control control)
        {
            try
            {
                if (control.SmallIconName.IsNotEmpty())
                {
                    var uri = GetUri(control.SmallIconName, control.IconDll);

                    /* Important - uri is null for ribbon darkgrey.xml */
                    if (uri != null)
                    {
                        miCtrl.SmallIcon = uri;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
            }

            try
            {
                if (control.LargeIconName.IsNotEmpty())
                {
                    var uri = GetUri(control.LargeIconName, control.IconDll);

                    /* Important - uri is null for ribbon darkgrey.xml */
                    if (uri != null)
                    {
                        miCtrl.LargeIcon = uri;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
            }

            try
            {
                // Only required for modifcation or shared controls
                // All other icons must be defined by name
                if (control.IsLarge != null && !new[] { Serializer.Control.TypeEnum.ContextMenuItem, Serializer.Control.TypeEnum.GalleryControl, Serializer.Control.TypeEnum.GalleryItem }.Contains(control.Type))
                {
                    // Context menu items, gallery controls and gallery items never get IsLarge
                    // from here, even when the description holds a value; for other types, a null
                    // IsLarge leaves the current size.
                    miCtrl.IsLarge = control.IsLarge.GetValueOrDefault();
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
            }

            try
            {
                // Only controls that belong to this add-in are realigned: small ones, where
                // IsLarge is null or false, are set to left alignment, and large ones keep their
                // alignment.
                if (control.Application.IsEqual(AddInName, true))
                {
                    if (miCtrl is IMapInfoControl mapInfoControl)
                    {
                        if (!control.IsLarge.GetValueOrDefault())
                        {
                            mapInfoControl.HorizontalAlignment = HorizontalAlignment.Left;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
            }

        }

        /// <summary>
        /// Check boxes get command wiring only, with no icons; the returned id is read from the
        /// live control after ModifyCommandControl has run.
        /// </summary>
        int ModifyCheckBox(IRibbonCheckBox miCtrl, Serializer.Control control)
        {
            ModifyCommandControl(miCtrl, control);
            return miCtrl.CommandId;
        }

        /// <summary>
        /// Toggle state is copied only when IsToggle is true, so a description with IsToggle false
        /// or null never clears an existing toggle. Example: IsToggle true and IsSelected null
        /// gives IsToggle true and IsSelected false.
        /// </summary>
        int ModifyButton(IRibbonButtonControl miCtrl, Serializer.Control control, bool isModify = false)
        {
            ModifyCommandControl(miCtrl, control, isModify);
            ModifyImageControl(miCtrl, control);

            if (control.IsToggle.GetValueOrDefault())
            {
                miCtrl.IsToggle = control.IsToggle.GetValueOrDefault();
                miCtrl.IsSelected = control.IsSelected.GetValueOrDefault();
            }

            return miCtrl.CommandId;
        }

        /// <summary>
        /// Menu buttons go through ModifyRibbonMenuItemImageControl, which replaces the
        /// description's icon names with the fixed 16x16 and 32x32 names.
        /// </summary>
        int ModifyRibbonMenuButton(IRibbonMenuItemControl miCtrl, Serializer.Control control, bool isModify = false)
        {
            ModifyCommandControl(miCtrl, control, isModify);
            // Hack, neue Version von MapInfo benutzt andere Icons - wird aber von uns nicht bereitgestellt.
            ModifyRibbonMenuItemImageControl(miCtrl, control);

            return miCtrl.CommandId;
        }

        /// <summary>
        /// Returns ToolButtonId rather than CommandId. The cursor is set only for a non-empty name.
        /// DrawMode is set only when positive and different, so DrawMode 0 leaves the live value.
        /// Modifier keys are set only when the description has a value that differs.
        /// </summary>
        int ModifyToolButton(IRibbonToolButtonControl miCtrl, Serializer.Control control, bool isModify = false)
        {
            ModifyCommandControl(miCtrl, control, isModify);
            ModifyImageControl(miCtrl, control);

            if (control.Cursor.IsNotEmpty())
            {
                miCtrl.Cursor = GetCursor(control.Cursor, control.CursorDll);
            }

            if (control.DrawMode > 0 && miCtrl.DrawMode != control.DrawMode)
            {
                miCtrl.DrawMode = control.DrawMode;
            }

            if (control.ModifierKeys != null && miCtrl.BModifierKeys != control.ModifierKeys.GetValueOrDefault())
            {
                miCtrl.BModifierKeys = control.ModifierKeys.GetValueOrDefault();
            }

            return miCtrl.ToolButtonId;
        }

        /// <summary>
        /// Copies the command, icon, tooltip and help settings of a chosen child button onto the
        /// split button's description, then applies them to the live control. With
        /// assignFirstVisibleButton, the child comes from GetFirstVisibleCommandButton(miCtrl,
        /// control); otherwise it comes from GetFirstCommandButton(control).
        /// </summary>
        void ModifySplitButton(IRibbonSplitControl miCtrl, Serializer.Control control, bool assignFirstVisibleButton = false)
        {
            var rb = assignFirstVisibleButton ? GetFirstVisibleCommandButton(miCtrl, control) : GetFirstCommandButton(control);
            if (rb != null)
            {
                control.SmallIconName = rb.SmallIconName;
                control.LargeIconName = rb.LargeIconName;
                control.IconDll = rb.IconDll;

                if (control.Cursor.IsNotEmpty())
                {
                    control.Cursor = rb.Cursor;
                    control.CursorDll = rb.CursorDll;
                }

                control.DrawMode = rb.DrawMode;
                control.CommandId = rb.CommandId;
                control.Calling = rb.Calling;
                control.CallingParameters = rb.CallingParameters;
                control.ToolTipDescription = rb.ToolTipDescription;
                control.ToolTipDisabledText = rb.ToolTipDisabledText;
                control.ToolTipText = rb.ToolTipText;
                control.HelpId = rb.HelpId;

                // A tool-button child is wired through a DelegateCommand that calls
                // OnSplitButtonClick with the child's UniqueName, which also becomes
                // CommandParameter. Any other child goes through ModifyCommandControl using the
                // values just copied.
                if (rb.Type == Serializer.Control.TypeEnum.ToolButton)
                {
                    miCtrl.Command = new DelegateCommand(CmdControlInfo.FromControl(control), OnSplitButtonClick, rb.UniqueName).ViewToContractAdapter();
                    miCtrl.CommandParameter = rb.UniqueName;
                }
                else
                {
                    ModifyCommandControl(miCtrl, control);
                }
            }

            // A HelpId of zero or below leaves the context help as it is; when a child was found,
            // the HelpId is the child's.
            if (control.HelpId > 0)
            {
                miCtrl.ContextHelpIdentifier = control.HelpId;
            }

            // Alignment, icons and tooltip are applied even when no child button was found, using
            // the description unchanged.
            miCtrl.HorizontalAlignment = HorizontalAlignment.Left;

            ModifyImageControl(miCtrl, control);
            miCtrl.ToolTip = CreateMIToolTip(control);
        }

        /// <summary>
        /// Gallery items receive command wiring and icons; the id is read back from the live
        /// control.
        /// </summary>
        int ModifyGalleryItem(IRibbonGalleryItem miCtrl, Serializer.Control control)
        {
            ModifyCommandControl(miCtrl, control);
            ModifyImageControl(miCtrl, control);
            return miCtrl.CommandId;
        }

        void ModifyGalleryControl(IRibbonGalleryControl miCtrl, Serializer.Control control)
        {
            if (miCtrl != null)
            {
                miCtrl.AddFilter("Alle");
            }
            // Inline? Ribbon Control not in a context menu and width > 100
            miCtrl.Inline = control.Inline.GetValueOrDefault();
            // The menu icon bar and manipulation are always enabled, and the sizes below are fixed
            // values rather than values from the description.
            miCtrl.IsMenuIconBarEnabled = true;
            miCtrl.IsManipulationEnabled = true;
            miCtrl.ExpandWidth = 330;
            miCtrl.ExpandHeight = 2 * miCtrl.ItemHeight + 180;
            miCtrl.ItemWidth = 159;
            miCtrl.ItemHeight = 45;
            miCtrl.Width = 87;
            miCtrl.Height = 75;
            ModifyImageControl(miCtrl, control);
        }

        /// <summary>
        /// Same steps as ModifyButton, without the toggle handling and without returning an id.
        /// </summary>
        void ModifyContextMenuItem(IContextMenuMenuItem miCtrl, Serializer.Control control, bool isModify = false)
        {
            ModifyCommandControl(miCtrl, control, isModify);
            ModifyImageControl(miCtrl, control);
        }

        /// <summary>
        /// Makes the named control MapInfo's current custom tool. Nothing happens for an empty
        /// name, a control that GetMIRibbonControl doesn't find, a disabled control, or a ControlId
        /// of zero or below.
        /// </summary>
        void ActivateTool(string controlName)
        {
            if (string.IsNullOrEmpty(controlName))
            {
                return;
            }

            var mrb = GetMIRibbonControl(controlName);
            if (mrb != null && mrb.Enabled)
            {
                // CustomTool
                var id = mrb.ControlId;
                if (id > 0)
                {
                    this.MapInfoApplication.SetCurrentCustomTool(id);
                }
            }
        }

        /// <summary>
        /// Drop-down buttons receive icon settings only; no command is wired here.
        /// </summary>
        void ModifyDropDownButton(IRibbonDropDownControl miCtrl, Serializer.Control control)
        {
            ModifyImageControl(miCtrl, control);
        }

        /// <summary>
        /// Only the description changes, not the live control. When at least one child exists and
        /// none is a DropDownMenuGroup, the child list is replaced by what
        /// GetDropDownMenuGroupContainer builds; an empty list stays as it is.
        /// </summary>
        void ModifyDropDownMenuGroup(IRibbonDropDownControl miCtrl, Serializer.Control control)
        {
            // We need a container
            var dd = control.Controls.FirstOrDefault(c => c.Type == Serializer.Control.TypeEnum.DropDownMenuGroup);

            if (dd == null && control.Controls.Count > 0)
            {
                control.Controls = GetDropDownMenuGroupContainer(control);
            }
        }

        void ModifyStackPanel(IStackPanel miCtrl, Serializer.Control control)
        {
            // Converts the serialized orientation with ToWindowsControlsOrientation and assigns
            // it.
            miCtrl.Orientation = control.Orientation.ToWindowsControlsOrientation();
        }

        /// <summary>
        /// Acts only when ModifyExistingControl is set. All steps share one try block, so the first
        /// exception skips the remaining steps and is logged as a RibbonControlException.
        /// </summary>
        void ModifyControl(IMapInfoControl miCtrl, Serializer.Control control)
        {
            if (!control.ModifyExistingControl)
            {
                return;
            }

            try
            {
                // Separators never get a caption, and an empty caption leaves the current one.
                if (control.Type != Serializer.Control.TypeEnum.ContextMenuSeparator)
                {
                    if (control.Caption.IsNotEmpty() && miCtrl.Caption != control.Caption)
                    {
                        miCtrl.Caption = control.Caption;
                    }
                }

                // A null Visible counts as visible, so a description without Visible shows the
                // control.
                if (miCtrl.Visible != control.Visible.GetValueOrDefault(true))
                {
                    miCtrl.Visible = control.Visible.GetValueOrDefault(true);
                }



                if (miCtrl is IImageControl imageControl)
                {
                    ModifyImageControl(imageControl, control);
                }

                // A split control is re-pointed at its first visible command button only when its
                // first child is a DropDownMenuGroup with Visible explicitly false; a null Visible
                // doesn't qualify.
                if (miCtrl is IRibbonSplitControl splitCtrl)
                {
                    var firstControlType = control.Controls.FirstOrDefault();
                    if (firstControlType?.Type == Serializer.Control.TypeEnum.DropDownMenuGroup && firstControlType.Visible == false)
                    {
                        ModifySplitButton(splitCtrl, control, true);
                    }
                }

            }
            catch (Exception ex)
            {
                ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
            }
        }

        /// <summary>
        /// Gives an insertion position within the list: maxIndex true appends at controlsCount,
        /// otherwise the smaller of the requested index and the count is used. Example:
        /// controlIndex 7 with controlsCount 4 gives 4, and controlIndex 2 gives 2.
        /// </summary>
        int GetIndex(int controlIndex, int controlsCount, bool? maxIndex)
        {
            return maxIndex.GetValueOrDefault() ? controlsCount : Math.Min(controlIndex, controlsCount);
        }

        #endregion // Private functions

        #region MapInfo / Ribbon Export

        /// <summary>
        /// Builds a new Serializer.Ribbon from MapInfo's live ribbon in this order: main tabs with
        /// their groups, then the matching contextual tabs, context menus and the map mini toolbar.
        /// It then adds version and culture and writes the result with Save. Every exported item is
        /// marked with AppNameMapInfo.
        /// </summary>
        public void SaveRibbons(string path, string resourceDefaultNameSpace = null)
        {
            var applicationRibbon = new Serializer.Ribbon
            {
                BackStageOptionTab = new BackStageOptionTab { Controls = new List<Serializer.Control>() },
                Tabs = new List<Serializer.Tab>()
            };

            // Tab and group Index values record their positions in MapInfo's live collections.
            for (int i = 0; i < MapInfoApplication.Ribbon.Tabs.Count; i++)
            {
                var tab = MapInfoApplication.Ribbon.Tabs[i];
                Serializer.Tab tabRibbon = new Serializer.Tab()
                {
                    Index = i,
                    Name = tab.Name,
                    Caption = tab.Caption,
                    KeyTip = tab.KeyTip,
                    Application = AppNameMapInfo,
                    Groups = new List<Serializer.Group>()
                };

                for (int j = 0; j < tab.Groups.Count; j++)
                {
                    IRibbonControlGroup ribbonGroup = tab.Groups[j];
                    // Substring(3) drops the first three characters of the tab name to form the
                    // tab argument for the resource lookups; a tab name shorter than three
                    // characters throws ArgumentOutOfRangeException.
                    Serializer.Group groupRibbon = new Serializer.Group()
                    {
                        Index = j,
                        Name = ribbonGroup.Name,
                        Caption = ribbonGroup.Caption,
                        KeyTip = GetValue(ribbonGroup.KeyTip),
                        Application = AppNameMapInfo,
                        SmallIconName = ribbonGroup.GetSmallIcon(),
                        IconDll = ribbonGroup.GetIconDll(),
                        Controls = GetControls(ribbonGroup.Controls, ribbonGroup.Name, tabRibbon.Name.Substring(3))
                    };

                    tabRibbon.Groups.Add(groupRibbon);
                }

                applicationRibbon.Tabs.Add(tabRibbon);
            }

            // Only contextual tabs named TabLayerStyle or TabLayerLabeling are exported, with
            // IsContextual set. Their Index is the position inside their own contextual tab group.
            foreach (var ctxTabGroup in MapInfoApplication.Ribbon.ContextualTabGroups)
            {
                for (int i = 0; i < ctxTabGroup.Tabs.Count; i++)
                {
                    var tab = ctxTabGroup.Tabs[i];
                    if (tab.Name.Equals(TabLayerStyle) || tab.Name.Equals(TabLayerLabeling))
                    {
                        Serializer.Tab tabRibbon = new Serializer.Tab()
                        {
                            Index = i,
                            Name = tab.Name,
                            Caption = tab.Caption,
                            KeyTip = tab.KeyTip,
                            Application = AppNameMapInfo,
                            IsContextual = true,
                            Groups = new List<Serializer.Group>()
                        };

                        for (int j = 0; j < tab.Groups.Count; j++)
                        {
                            IRibbonControlGroup ribbonGroup = tab.Groups[j];
                            // Four named groups are left out, but Index keeps the live position j,
                            // so exported indexes can have gaps; if group 1 is skipped, the
                            // remaining groups get 0, 2 and so on.
                            if (!ribbonGroup.Name.Equals("LayerStyleTranslucency") &&
                                !ribbonGroup.Name.Equals("LayerStyleImageStyles") &&
                                !ribbonGroup.Name.Equals("LabelContent") &&
                                !ribbonGroup.Name.Equals("LabelFont"))
                            {
                                Serializer.Group groupRibbon = new Serializer.Group()
                                {
                                    Index = j,
                                    Name = ribbonGroup.Name,
                                    Caption = ribbonGroup.Caption,
                                    KeyTip = GetValue(ribbonGroup.KeyTip),
                                    Application = AppNameMapInfo,
                                    SmallIconName = ribbonGroup.GetSmallIcon(),
                                    IconDll = ribbonGroup.GetIconDll(),
                                    Controls = GetControls(ribbonGroup.Controls, ribbonGroup.Name, tabRibbon.Name.Substring(3))
                                };

                                tabRibbon.Groups.Add(groupRibbon);
                            }
                        }

                        applicationRibbon.Tabs.Add(tabRibbon);
                    }

                }
            }

            applicationRibbon.ContextMenus = new List<Serializer.ContextMenu>();

            int index = 0;
            // Every ContextMenuId value is exported in enum order, and index numbers the menus
            // from 0.
            var contextMenuEnumValues = Enum.GetValues(typeof(ContextMenuId));

            foreach (ContextMenuId contextMenuId in contextMenuEnumValues)
            {
                var contextMenu = MapInfoApplication.ContextMenus.GetContextMenu(contextMenuId);

                Serializer.ContextMenu contextMenuRibbon = new Serializer.ContextMenu()
                {
                    Name = contextMenuId.ToString(),
                    Index = index,
                    Controls = GetControls(contextMenu.Controls, contextMenuId.ToString(), "")
                };

                applicationRibbon.ContextMenus.Add(contextMenuRibbon);

                index++;
            }

            // mini bar
            {
                index = 0;
                applicationRibbon.MapMiniToolBar = new Serializer.MiniToolbar()
                {
                    Controls = new List<Serializer.Control>()
                };

                // The index advances for every mini-toolbar control, including those dropped as
                // Unknown, so the saved indexes keep their live positions.
                foreach (var mic in MapInfoApplication.ContextMenus.MapMiniToolBar.Controls)
                {
                    var ctrl = GetControl(mic, index, "", "");
                    index++;

                    if (ctrl.Type != Serializer.Control.TypeEnum.Unknown)
                    {
                        applicationRibbon.MapMiniToolBar.Controls.Add(ctrl);
                    }
                }

                // MapInfo's version and locale are saved with the ribbon, together with the
                // optional resource namespace passed to Save.
                applicationRibbon.VersionMapInfo = this.Gis.Version.ToString();
                applicationRibbon.CultureMapInfo = Gis.SystemInfo.MiLocale;

                applicationRibbon.Save(path, null, null, null, resourceDefaultNameSpace);
            }
        }

        /// <summary>
        /// Created on first access from MapInfo's program directory plus
        /// MapInfo.StyleResources.dll, then cached in _resourceReader for every later GetControl
        /// call.
        /// </summary>
        private ResourceReader ResourceReader
        {
            get
            {
                if (_resourceReader == null)
                {
                    var pathToApplication = MapInfoApplication.EvalMapBasicCommand("ProgramDirectory$( ) ");
                    string resourceFilePath = Path.Combine(pathToApplication, "MapInfo.StyleResources.dll");

                    _resourceReader = new ResourceReader()
                    {
                        FileName = resourceFilePath
                    };
                }
                return _resourceReader;
            }
        }

        private MapInfoControlResourceReader MapInfoControlResourceReader
        {
            get
            {
                // Built once and cached. The assembly path depends on the locale and on IsRuntime:
                // "en" reads the main assembly in the program directory, and any other locale
                // reads a satellite ".resources.dll" in a subfolder named after the locale.
                if (_mapInfoControlResourceReader == null)
                {
                    var pathToApplication = MapInfoApplication.EvalMapBasicCommand("ProgramDirectory$( ) ");
                    var miLocale = Gis.SystemInfo.MiLocale;

                    // e.g. c:\Program Files\MapInfo\TabDev\MapInfo.Controls.Properties.Resources.de.resources
                    //      c:\Program Files\MapInfo\TabDev\MapInfo.Controls.Properties.Resources.MapInfo.Controls
                    string resFilePath = miLocale.IsEqual("en", true) ? "(MapInfo.Controls.Properties.Resources)" : $"MapInfo.Controls.Properties.Resources.{miLocale}.resources";

                    // Runtime Problem in MapInfo 2017, the 2 different DLLs MapInfo.Controls.dll and MapInfo.Controls.RT.dll contains the same resources but with different Icons
                    var strResourceDll = IsRuntime ? "MapInfo.Controls.RT" : "MapInfo.Controls";
                    var se = miLocale == "en" ? "" : ".resources";
                    // Example: locale "de" without runtime gives <program
                    // dir>\de\MapInfo.Controls.resources.dll; locale "en" with runtime gives
                    // <program dir>\MapInfo.Controls.RT.dll.
                    var resourceDllFilePath = miLocale == "en" ? Path.Combine(pathToApplication, strResourceDll + se + ".dll") : Path.Combine(Path.Combine(pathToApplication, miLocale), strResourceDll + se + ".dll");

                    _mapInfoControlResourceReader = new MapInfoControlResourceReader(resourceDllFilePath, resFilePath);
                }
                return _mapInfoControlResourceReader;
            }
        }

        public ApplicationInfo AppInfo { get; }


        /// <summary>
        /// Converts one live MapInfo control into a Serializer.Control with all Requires flags set
        /// to None. Icon names come from ResourceReader using the name, parent and tab, and IconDll
        /// is set only when some icon name was found. Tooltips come from
        /// MapInfoControlResourceReader. Groups and galleries recurse through GetControls.
        /// </summary>
        Serializer.Control GetControl(IMapInfoControl miControl, int index, string parentName, string tabName)
        {
            Serializer.Control control = new Serializer.Control()
            {
                Index = index,
                Name = miControl.Name,
                Caption = miControl.Caption,
                KeyTip = GetValue(miControl.KeyTip),
                Enabled = miControl.Enabled,

                SmallIconName = this.ResourceReader.GetSmallIconName(miControl.Name, parentName, tabName, miControl.ControlType),
                LargeIconName = this.ResourceReader.GetLargeIconName(miControl.Name, parentName, tabName, miControl.ControlType),
                Application = AppNameMapInfo,
                Type = GetControlType(miControl.ControlType),
                RequiresEditable = Serializer.Control.BoolEnum.None,
                RequiresMappable = Serializer.Control.BoolEnum.None,
                RequiresReadOnly = Serializer.Control.BoolEnum.None,
                RequiresSelection = Serializer.Control.BoolEnum.None,
                RequiresFrontWindow = Serializer.Control.FrontWindowEnum.None,
            };

            // MapInfo.StyleResources Resources Available?
            control.IconDll = (control.SmallIconName.IsNotEmpty() || control.LargeIconName.IsNotEmpty()) ? "MapInfo.StyleResources" : "";

            // Keys are matched against the name after ReplaceWith removes "Button", and the first
            // match is used. When nothing matches, FirstOrDefault yields a default pair with a
            // null Key, which the check below catches.
            var resourceToolTips = this.MapInfoControlResourceReader.CommandToolTipsDictionary.FirstOrDefault(x => x.Key.IsEqual(control.Name.ReplaceWith("Button", ""), true));

            if (resourceToolTips.Key != null && resourceToolTips.Value != null)
            {
                control.ToolTipDescription = resourceToolTips.Value.TooltipDescription;
                control.ToolTipText = resourceToolTips.Value.TooltipText;
                control.ToolTipDisabledText = resourceToolTips.Value.ToolTipDisabledText;
                control.KeyGesture = resourceToolTips.Value.KeyGesture;
            }

            // Visible is written only when true, so a hidden control leaves control.Visible as the
            // initializer left it.
            if (miControl.Visible)
            {
                control.Visible = miControl.Visible;
            }

            // A help id is kept only when the text of ContextHelpIdentifier parses as an int.
            if (miControl.ContextHelpIdentifier != null && int.TryParse(miControl.ContextHelpIdentifier.ToString(), out int contextHelpId))
            {
                control.HelpId = contextHelpId;
            }

            if (miControl is IRibbonButtonControl btnCtrl)
            {
                control.IsToggle = btnCtrl.IsToggle;
                control.IsSelected = btnCtrl.IsSelected;
            }

            if (miControl is ICommandControl commandCtrl)
            {
                // If reading CommandId throws, Calling is simply left unset.
                try
                {
                    // CommandId NULL?
                    control.Calling = commandCtrl.CommandId.ToString();
                }
                catch { }
            }

            if (miControl is IRibbonToolButtonControl btnToolCtrl)
            {
                control.Cursor = btnToolCtrl.Cursor;
                control.ModifierKeys = btnToolCtrl.BModifierKeys;
                control.DrawMode = btnToolCtrl.DrawMode;
            }

            if (miControl is IImageControl imageCtrl)
            {
                control.IsLarge = imageCtrl.IsLarge;
            }

            if (miControl is IStackPanel stackPanel)
            {
                switch (stackPanel.Orientation)
                {
                    case System.Windows.Controls.Orientation.Horizontal:
                        control.Orientation = Serializer.Control.OrientationEnum.Horizontal;
                        break;
                    case System.Windows.Controls.Orientation.Vertical:
                        control.Orientation = Serializer.Control.OrientationEnum.Vertical;
                        break;
                }
            }

            if (miControl is IControlGroup grpCtrl)
            {
                // Children inherit this control's name as parentName, while tabName is passed down
                // unchanged.
                control.Controls = GetControls(grpCtrl.Controls, miControl.Name, tabName);
            }

            if (miControl is IRibbonGalleryControl galleryCtrl)
            {
                control.Inline = galleryCtrl.Inline;
                // Galleries record Inline, and their items come from the GetControls overload that
                // takes the gallery itself.
                control.Controls = GetControls(galleryCtrl, miControl.Name, tabName);
            }

            if (miControl is IRibbonGalleryItem galleryGroupCtrl)
            {
                // Gallery items are always saved as large, overriding the IsLarge value read
                // above.
                control.IsLarge = true;
            }

            // Empty Name and Comment values are stored as null rather than as empty strings.
            if (string.IsNullOrEmpty(control.Name))
            {
                control.Name = null;
            }

            if (string.IsNullOrEmpty(control.Comment))
            {
                control.Comment = null;
            }

            return control;
        }
        #endregion // MapInfo / Ribbon Export
    }
}
