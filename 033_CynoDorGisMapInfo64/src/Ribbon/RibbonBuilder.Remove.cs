/*
 * Finds groups in the host MapInfo ribbon, flattens serialized ribbon descriptions into flat
 * control lists, builds tooltips with fallback texts, and undoes this builder's ribbon changes.
 * CleanUp is the removal entry point: it clears backstage entries, then walks ApplicationRibbon's
 * tabs, context menus and mini toolbar. Items whose Application matches AddInName are removed from
 * the host collections. Items of other applications are kept, and a hidden MapInfo item is made
 * visible again. Unexpected errors are wrapped in RibbonControlException, while one that is
 * already a RibbonControlException is rethrown unchanged.
 */
using CynoDor.Gis.MapInfo64.Contracts;
using CynoDor.Gis.MapInfo64.Error;
using CynoDor.Gis.MapInfo64.Extensions;
using CynoDor.Gis.MapInfo64.Serializer;
using CynoDor.Gis.MapInfo64.TextResources;
using MapInfo.Types;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Input;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
    public partial class RibbonBuilder
    {
        /// <summary>
        /// Select is lazy, so tabs are searched in order and the search stops at the first tab that
        /// yields a group. The result is null when the host Ribbon is null or no tab has the group.
        /// </summary>
        public IRibbonControlGroup GetMapInfoRibbonGroup(string controlName)
        {
            return MapInfoApplication.Ribbon?.Tabs.Select(ribbonTab => GetMIRibbonGroup(controlName, ribbonTab, AddInName))
                                     .FirstOrDefault(ribGroup => ribGroup != null);
        }

        /// <summary>
        /// The UniqueName match is tried before the plain Name. A null tab gives null rather than
        /// an exception.
        /// </summary>
        public IRibbonControlGroup GetMIRibbonGroup(Serializer.Group ribGroup, IRibbonTab ribTab)
        {
            if (ribTab == null)
            {
                return null;
            }
            return ribTab.Groups.FirstOrDefault(t => t.Name.IsEqual(ribGroup.UniqueName))
                ?? ribTab.Groups.FirstOrDefault(t => t.Name.IsEqual(ribGroup.Name));
        }

        /// <summary>
        /// Same lookup order as the overload above, with the unique form built by
        /// GetUniqueName(name, app).
        /// </summary>
        public IRibbonControlGroup GetMIRibbonGroup(string name, IRibbonTab ribTab, string app)
        {
            if (ribTab == null)
            {
                return null;
            }
            return ribTab.Groups.FirstOrDefault(t => t.Name.IsEqual(GetUniqueName(name, app)))
                ?? ribTab.Groups.FirstOrDefault(t => t.Name.IsEqual(name));
        }

        /// <summary>
        /// The explicit cast throws InvalidCastException when the found control is not an
        /// IControlGroup. A control that is not found gives null through the null-conditional.
        /// </summary>
        public IMapInfoControlCollection GetMIRibbonControlGroup(string name, string app)
        {
            return ((IControlGroup)GetMIRibbonControl(name, app))?.Controls;
        }

        /// <summary>
        /// MapinfoRibbon's controls come first, and ApplicationRibbon's are merged in through
        /// AddRangeUnique.
        /// </summary>
        private List<BaseControl> GetControls()
        {
            var controls = GetControlsList(MapinfoRibbon);
            controls.AddRangeUnique(GetControlsList(ApplicationRibbon));
            return controls;
        }

        /// <summary>
        /// Tabs themselves are not added, and Tabs must be non-null or the foreach throws. Each
        /// group is added before its descendants and is tagged with its tab's name. Backstage,
        /// mini-toolbar and context-menu controls get a null TabName.
        /// </summary>
        public List<BaseControl> GetControlsList(Serializer.Ribbon ribbonXml)
        {
            var controls = new List<BaseControl>();
            foreach (var tab in ribbonXml.Tabs)
            {
                if (tab == null)
                {
                    continue;
                }

                foreach (var group in tab.Groups)
                {
                    controls.Add(group);
                    group.TabName = tab.Name;
                    controls.AddRange(GetControlsRecursive(group.Controls, tab.Name));
                }
            }

            if (ribbonXml.BackStageOptionTab != null)
            {
                controls.AddRange(GetControlsRecursive(ribbonXml.BackStageOptionTab.Controls, null));
            }
            if (ribbonXml.MapMiniToolBar != null)
            {
                controls.AddRange(GetControlsRecursive(ribbonXml.MapMiniToolBar.Controls, null));
            }

            if (ribbonXml.ContextMenus != null)
            {
                foreach (var contextMenu in ribbonXml.ContextMenus)
                {
                    controls.AddRange(GetControlsRecursive(contextMenu.Controls, null));
                }
            }

            return controls;
        }

        /// <summary>
        /// Depth-first with children listed before their parent. Example: button B holding child C
        /// yields C, then B. Each control's current Cursor is saved to OriginalCursor as it is
        /// visited.
        /// </summary>
        private List<Control> GetControlsRecursive(List<Control> controls, string tabName)
        {
            var allControls = new List<Control>();
            if (controls != null)
            {
                foreach (var control in controls)
                {
                    if (control.Controls?.Count > 0)
                    {
                        allControls.AddRange(GetControlsRecursive(control.Controls, tabName));
                    }
                    control.TabName = tabName;
                    control.OriginalCursor = control.Cursor;
                    allControls.Add(control);
                }
            }
            return allControls;
        }


        /// <summary>
        /// Turns an empty string into null, so callers can treat empty and missing values alike.
        /// </summary>
        private String GetValue(string value)
        {
            if (String.IsNullOrEmpty(value))
            {
                return null;
            }
            return value;
        }

        /// <summary>
        /// Tabs and groups have no key gesture and use an empty Requirements, so their disabled
        /// text falls back to the generic default.
        /// </summary>
        private MapInfoRibbonToolTip CreateMIToolTip(Serializer.Tab tab)
        {
            return CreateMIToolTip(tab.ToolTipDescription, tab.ToolTipText, tab.ToolTipDisabledText, tab.Caption, string.Empty, new Requirements(), tab.HelpId > 0);
        }

        private MapInfoRibbonToolTip CreateMIToolTip(Serializer.Group group)
        {
            return CreateMIToolTip(group.ToolTipDescription, group.ToolTipText, group.ToolTipDisabledText, group.Caption, string.Empty, new Requirements(), group.HelpId > 0);
        }

        private MapInfoRibbonToolTip CreateMIToolTip(Serializer.Control control)
        {
            // Only controls pass their key gesture and a Requirements built from the control, so
            // only they get a requirement-specific disabled text.
            return CreateMIToolTip(control.ToolTipDescription, control.ToolTipText, control.ToolTipDisabledText, control.Caption, control.KeyGesture, new Requirements(control), control.HelpId > 0);
        }

        /// <summary>
        /// No tooltip at all is returned when the main text is empty, even if a description exists.
        /// </summary>
        private MapInfoRibbonToolTip CreateMIToolTip(string description, string text, string disabledText, string ctrlCaption, string ctlKeyGesture, Requirements reqs, bool showHelpText)
        {
            if (string.IsNullOrEmpty(text))
            {
                return null;
            }
            var descriptionTextTT = description;
            // An empty description falls back to the caption. A key gesture is then appended:
            // caption "Zoom" with gesture "Ctrl+Z" becomes "Zoom (Ctrl+Z)".
            if (string.IsNullOrEmpty(descriptionTextTT))
            {
                descriptionTextTT = ctrlCaption;
            }
            if (!(string.IsNullOrEmpty(ctlKeyGesture)))
            {
                descriptionTextTT += string.Format(" ({0})", ctlKeyGesture);
            }
            var disabledTooltip = disabledText;
            // Explicit disabled text wins, otherwise one is derived from the requirements.
            if (String.IsNullOrEmpty(disabledTooltip))
            {
                disabledTooltip = GetDisableToolTip(reqs);
            }
            // Rich tooltips open to the left at a fixed offset of 230 by 66.
            return new MapInfoRibbonToolTip
            {
                ToolTipDescription = descriptionTextTT,
                ToolTipText = text,
                ToolTipDisabledText = disabledTooltip,
                Placement = PlacementMode.Left,
                HorizontalOffSet = 230,
                VerticalOffSet = 66,
                ShowHelpText = showHelpText
            };
        }

        /// <summary>
        /// A text-only tooltip that follows the mouse and is not shown while the control is
        /// disabled. Empty text again means no tooltip.
        /// </summary>
        private MapInfoRibbonToolTip CreateSimpleToolTip(Serializer.Control control)
        {
            if (String.IsNullOrEmpty(control.ToolTipText))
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
        /// The first requirement that is set picks the resource key, in this priority: front
        /// window, then editable plus selection, editable, selection, and finally table. Example:
        /// Editable set with Selection None gives DefaultDisabledTextRequiresLayerEditable. Each
        /// lookup passes the DefaultDisabledText lookup as its second argument.
        /// </summary>
        private string GetDisableToolTip(Requirements reqs)
        {
            if (reqs.FrontWindow != Control.FrontWindowEnum.None)
            {
                return GetWindowTooltip(reqs);
            }
            if (reqs.Editable != Control.BoolEnum.None && reqs.Selection != Control.BoolEnum.None)
            {
                return GetResourceString("DefaultDisabledTextRequiresSelectionEditable", GetResourceString("DefaultDisabledText", string.Empty));
            }
            if (reqs.Editable != Control.BoolEnum.None)
            {
                return GetResourceString("DefaultDisabledTextRequiresLayerEditable", GetResourceString("DefaultDisabledText", string.Empty));
            }
            if (reqs.Selection != Control.BoolEnum.None)
            {
                return GetResourceString("DefaultDisabledTextRequiresSelection", GetResourceString("DefaultDisabledText", string.Empty));
            }
            if (!String.IsNullOrEmpty(reqs.Table))
            {
                return GetResourceString("DefaultDisabledTextRequiresTable", GetResourceString("DefaultDisabledText", string.Empty));
            }
            return GetResourceString("DefaultDisabledText", string.Empty);
        }

        /// <summary>
        /// The second argument for each window type is ResourcesSDK.DisableTextWindow formatted
        /// with that window type's name. Values outside Map, Layout and Browser give an empty
        /// string.
        /// </summary>
        private string GetWindowTooltip(Requirements reqs)
        {
            if (reqs.FrontWindow == Control.FrontWindowEnum.None)
            {
                return string.Empty;
            }
            switch (reqs.FrontWindow)
            {
                case Control.FrontWindowEnum.Map:
                    return (GetResourceString("DefaultDisabledTextRequiresFrontMap", (String.Format(ResourcesSDK.DisableTextWindow, ResourcesSDK.WindowTypeMap))));
                case Control.FrontWindowEnum.Layout:
                    return (GetResourceString("DefaultDisabledTextRequiresFrontLayout", (String.Format(ResourcesSDK.DisableTextWindow, ResourcesSDK.WindowTypeLayout))));
                case Control.FrontWindowEnum.Browser:
                    return (GetResourceString("DefaultDisabledTextRequiresFrontBrowser", (String.Format(ResourcesSDK.DisableTextWindow, ResourcesSDK.WindowTypeBrowser))));
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Backstage entries go first, then the ribbon described by ApplicationRibbon.
        /// MapinfoRibbon is not walked here.
        /// </summary>
        public void CleanUp()
        {
            RemoveBackStageTabs();
            RibbonsCleanUp(ApplicationRibbon);
        }

        /// <summary>
        /// Tabs, context menus and the mini toolbar are processed in that order. Each step returns
        /// early on a null description.
        /// </summary>
        public void RibbonsCleanUp(Serializer.Ribbon ribbonXml)
        {
            RemoveRibbons(ribbonXml);
            RemoveContextMenus(ribbonXml);
            RemoveMiniToolbars(ribbonXml);
        }

        private void RemoveMiniToolbars(Serializer.Ribbon ribbonXml)
        {
            if (ribbonXml?.MapMiniToolBar == null)
            {
                return;
            }
            // MapMiniToolBar.Controls must be non-null, as only the ribbon and the toolbar
            // themselves are null-checked.
            foreach (var control in ribbonXml.MapMiniToolBar.Controls)
            {
                RemoveRibbonControl(control, MapInfoApplication.ContextMenus.MapMiniToolBar.Controls);
            }
        }

        /// <summary>
        /// Context-menu removals come from two sources. Whole menus are listed in ContextMenus.
        /// Loose top-level controls are either context-menu items or separators whose
        /// ParentControlName contains ContextMenuSeparatorParent, and each names its target menu in
        /// ParentControlName.
        /// </summary>
        private void RemoveContextMenus(Serializer.Ribbon ribbonXml)
        {
            if (ribbonXml == null)
            {
                return;
            }
            if (ribbonXml.ContextMenus != null)
            {
                foreach (ContextMenu menuXml in ribbonXml.ContextMenus)
                {
                    RemoveContextMenus(menuXml, null);
                }
            }
            if (ribbonXml.Controls == null)
            {
                return;
            }
            foreach (var control in ribbonXml.Controls.Where(c => c.Type == Control.TypeEnum.ContextMenuItem || (c.Type == Control.TypeEnum.ContextMenuSeparator && c.ParentControlName.Contains(ContextMenuSeparatorParent))))
            {
                RemoveContextMenus(null, control);
            }
        }

        private void RemoveContextMenus(ContextMenu menuXml, Control control)
        {
            // The menu name, or the control's ParentControlName, must match a ContextMenuId member
            // exactly. Otherwise Enum.Parse throws ArgumentException, and nothing here catches it.
            ContextMenuId contextMenuId = menuXml == null ? (ContextMenuId)Enum.Parse(typeof(ContextMenuId), control.ParentControlName) : (ContextMenuId)Enum.Parse(typeof(ContextMenuId), menuXml.Name);
            var mapInfoContextMenu = MapInfoApplication.ContextMenus.GetContextMenu(contextMenuId);
            // A menu the host does not return is skipped silently.
            if (mapInfoContextMenu == null)
            {
                return;
            }
            // This branch runs only when a single control is removed; a menu whose Controls list
            // is null has nothing to remove.
            if (menuXml == null)
            {
                RemoveRibbonControl(control, mapInfoContextMenu.Controls);
                return;
            }
            // A menu entry with a null Controls list is treated as empty.
            foreach (var control1 in menuXml.Controls ?? new List<Control>())
            {
                RemoveRibbonControl(control1, mapInfoContextMenu.Controls);
            }
        }

        /// <summary>
        /// An about section is removed only if one was stored. For options, the named group is
        /// emptied before RemoveOption is called. Each step needs AddInOption and a non-empty
        /// OptionGroupName.
        /// </summary>
        private void RemoveBackStageTabs()
        {
            if (AddinAboutSection != null)
            {
                MapInfoApplication.BackStage.GetBackStageTab(BackStageTabs.HelpAbout).Controls.Remove(AddinAboutSection);
            }
            if (AddInOption != null)
            {
                if (!string.IsNullOrEmpty(OptionGroupName))
                {
                    if (MapInfoApplication.BackStage.GetBackStageOptionTab() != null)
                    {
                        var mapInfoApplicationOptionGroup = (IControlGroup)MapInfoApplication.BackStage.GetBackStageOptionTab().Controls.FirstOrDefault(c => c.Name == OptionGroupName);
                        if (mapInfoApplicationOptionGroup != null)
                        {
                            // ToList takes a copy, so removing items does not change the
                            // collection being enumerated.
                            foreach (var option in mapInfoApplicationOptionGroup.Controls.ToList())
                            {
                                mapInfoApplicationOptionGroup.Controls.Remove(option);
                            }
                        }
                        MapInfoApplication.BackStage.GetBackStageOptionTab().RemoveOption(AddInOption, OptionGroupName);
                    }
                }
            }

        }

        /// <summary>
        /// Tabs must be non-null, since only the ribbon itself is null-checked.
        /// </summary>
        private void RemoveRibbons(Serializer.Ribbon ribbonXml)
        {
            if (ribbonXml == null)
            {
                return;
            }
            foreach (var tab in ribbonXml.Tabs)
            {
                RemoveRibbonTab(tab);
            }
        }

        /// <summary>
        /// The tab is removed from the host ribbon and then from the ApplicationRibbon model,
        /// keeping the two in step. A tab the host does not have is ignored.
        /// </summary>
        public void RemoveRibbonTab(string name, string application)
        {

            try
            {
                var ribbonTab = GetMIRibbonTab(name, application);
                if (ribbonTab == null)
                {
                    return;
                }
                MapInfoApplication.Ribbon.Tabs.Remove(ribbonTab);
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
        /// A null tab is ignored. If the host has no ordinary tab and the tab belongs to MapInfo,
        /// its contextual tab is made visible again when the description had Visible false or
        /// unset.
        /// </summary>
        public void RemoveRibbonTab(Serializer.Tab tab)
        {
            try
            {
                if (tab == null)
                {
                    return;
                }

                var miTab = GetMIRibbonTab(tab);
                if (miTab == null && tab.IsApplicationMapInfo())
                {
                    var coTab = GetMIContextualRibbonTab(tab.Name);
                    if (coTab != null && (tab.Visible == false || tab.Visible == null))
                    {
                        coTab.Visible = true;
                    }
                }

                // A tab owned by AddInName is removed whole and its groups are not visited.
                if (tab.Application.IsEqual(AddInName))
                {
                    MapInfoApplication.Ribbon.Tabs.Remove(miTab);
                    return;
                }
                if (miTab == null)
                {
                    return;
                }
                // A tab of another application stays in place. A MapInfo tab that was hidden is
                // made visible again, then only the groups this description added are removed.
                if (tab.IsApplicationMapInfo() && (tab.Visible == false || tab.Visible == null))
                {
                    miTab.Visible = true;
                }

                foreach (var group in tab.Groups)
                {
                    RemoveRibbonGroup(group, miTab);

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
        /// The plain name is tried before the unique name here, the reverse of GetMIRibbonGroup.
        /// After the host removal, the ApplicationRibbon model is updated both through
        /// GetControl(tabName) and through the matching entry in Tabs. Wrapped errors carry the
        /// application rather than AddInName.
        /// </summary>
        public void RemoveRibbonGroup(string name, string tabName, string application)
        {
            try
            {
                var miTab = GetMIRibbonTab(tabName, application);
                if (miTab == null)
                {
                    return;
                }

                var miGroup = miTab.Groups.FirstOrDefault(c => c.Name.IsEqual(name)) ??
                              miTab.Groups.FirstOrDefault(c => c.Name.IsEqual(GetUniqueName(name, application)));
                if (miGroup == null)
                {
                    return;
                }
                miTab.Groups.Remove(miGroup);
                ApplicationRibbon.GetControl(tabName)?.RemoveChild(name, application);
                ApplicationRibbon.Tabs.FirstOrDefault(x => x.Name == tabName)?.RemoveChild(name, application);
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

        public void RemoveRibbonGroup(Serializer.Group group, IRibbonTab tab)
        {
            try
            {
                // Groups under GroupDeveloper are found by the tab name followed by AddInName,
                // e.g. tab "HOME" and AddInName "X" gives "HOMEX". Other groups are found by
                // UniqueName.
                string groupName = group.ParentControlName.IsEqual(GroupDeveloper) ? tab.Name + AddInName : group.UniqueName;

                var miGroup = tab.Groups.FirstOrDefault(c => c.Name.IsEqual(groupName));
                if (miGroup == null)
                {
                    return;
                }

                if (group.IsApplicationMapInfo() && (group.Visible == false || group.Visible == null))
                {
                    miGroup.Visible = true;
                }
                // An owned group is removed whole unless it sits under GroupDeveloper. In that
                // case, and for groups of other applications, the group stays and only the
                // described controls are removed from it.
                if (group.Application.IsEqual(AddInName) && !group.ParentControlName.IsEqual(GroupDeveloper))
                {
                    tab.Groups.Remove(miGroup);
                }
                else
                {
                    foreach (var control in group.Controls)
                    {
                        RemoveRibbonControl(control, miGroup.Controls);
                    }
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

        public void RemoveRibbonControl(Serializer.Control control, IMapInfoControlCollection controls)
        {
            try
            {
                // A null Name is replaced with an empty string on the serialized control itself
                // before the lookup.
                if (control.Name == null)
                {
                    control.Name = String.Empty;
                }
                var mapInfoRibControl = controls.FirstOrDefault(c => c.Name.IsEqual(control.UniqueName));
                if (mapInfoRibControl == null)
                {
                    return;
                }

                // Children are handled before the parent. When the host group's first child is
                // itself a group and the description's first child is not a DropDownMenuGroup,
                // each child is also searched for inside that nested group, then in the direct
                // controls.
                if (control.Controls != null)
                {
                    foreach (var ctrl in control.Controls)
                    {
                        var controlGroup = mapInfoRibControl as IControlGroup;
                        if (controlGroup != null)
                        {
                            if (controlGroup.Controls.FirstOrDefault()?.ControlType == ControlType.Group)
                            {
                                if (control.Controls.FirstOrDefault()?.Type != Control.TypeEnum.DropDownMenuGroup)
                                {
                                    var group = controlGroup.Controls.FirstOrDefault();
                                    if (group != null)
                                    {
                                        RemoveRibbonControl(ctrl, ((IControlGroup)group).Controls);
                                    }
                                }
                            }
                            RemoveRibbonControl(ctrl, controlGroup.Controls);
                        }
                    }
                }
                // Owned controls are removed. For others, only an explicit Visible false flips the
                // host control back to visible, while true or null leaves it unchanged.
                if (control.Application.IsEqual(AddInName))
                {
                    controls.Remove(mapInfoRibControl);
                }
                else
                {
                    if (control.Visible.HasValue)
                    {
                        if (control.Visible == false)
                        {
                            mapInfoRibControl.Visible = !control.Visible.Value;
                        }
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

        /// <summary>
        /// A null collection ends the recursion. A direct match by plain name, then by unique name,
        /// is removed both from the host and from the ApplicationRibbon model under parentName.
        /// </summary>
        public void RemoveRibbonControl(string name, string app, string parentName, IMapInfoControlCollection controls)
        {
            try
            {
                if (controls == null)
                {
                    return;
                }
                var miRibbonControl = controls.FirstOrDefault(c => c.Name.IsEqual(name)) ?? controls.FirstOrDefault(c => c.Name.IsEqual(GetUniqueName(name, app)));
                if (miRibbonControl != null)
                {
                    ApplicationRibbon.GetControl(parentName)?.RemoveChild(name, app);
                    controls.Remove(miRibbonControl);
                    return;
                }

                // Without a direct match, every host group is searched again. Its inner collection
                // is fetched by name through GetMIRibbonControlGroup. A failure inside one group
                // is logged and the loop moves on to the next.
                foreach (var control in controls)
                {
                    try
                    {
                        if (control is IControlGroup)
                        {
                            var ctrls = GetMIRibbonControlGroup(control.Name, app);
                            RemoveRibbonControl(name, app, parentName, ctrls);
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

        /// <summary>
        /// Resetting only restores command defaults through SetCommandDefaults.
        /// </summary>
        public void ResetRibbon(Control.FrontWindowEnum windowType)
        {
            SetCommandDefaults();
        }
    }
}
