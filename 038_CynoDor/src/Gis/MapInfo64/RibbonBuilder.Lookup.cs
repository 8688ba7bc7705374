/*
 * Reads the controls that MapInfo currently shows and the controls listed in the add-in's
 * XML-serialized ribbon description, builds ribbon tooltips, and removes the add-in's items again
 * during cleanup. Name lookups first try the app-prefixed unique name from GetUniqueName and then
 * fall back to the plain name. CleanUp removes the backstage entries first. It then removes, for
 * Ribbon and then ApplicationRibbon, the tabs, the context menu controls and the mini toolbar
 * controls. Errors while reading controls are logged through ErrorHandler and reading continues;
 * errors while removing a tab are raised as RibbonControlException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls.Primitives;
using System.Xml.Serialization;
using CynoDor.Gis.MapInfo64.Error;
using CynoDor.Gis.MapInfo64.Serializer;
using CynoDor.Gis.MapInfo64.TextResources;
using MapInfo.Types;
using Button = System.Windows.Controls.Button;
using ContextMenu = CynoDor.Gis.MapInfo64.Serializer.ContextMenu;
using Control = CynoDor.Gis.MapInfo64.Serializer.Control;
using Group = CynoDor.Gis.MapInfo64.Serializer.Group;

namespace CynoDor.Gis.MapInfo64
{
    public partial class RibbonBuilder
    {
        #region Ribbon Remove

        /// <summary>
        /// Note: Context menus are defined in the MapInfo.Types.ContextMenuId.
        /// v17 introduced new context menus. 
        /// </summary>
        /// <returns></returns>
        private List<IMapInfoControl> GetMIContextMenuControls()
        {
            // Gathers the controls of every context menu listed below, in the order shown, into
            // one list. Menus that MapInfo does not provide add nothing, because the per-menu
            // overload returns an empty list for them. A control found in several menus appears
            // once per menu.
            var all = new List<IMapInfoControl>();

            var objLayerCXMControls = GetMIContextMenuControls(ContextMenuId.LayerCXM);
            all.AddRange(objLayerCXMControls);

            var objFrontWindowGraphViewCXMControls = GetMIContextMenuControls(ContextMenuId.FrontWindowGraphViewCXM);
            all.AddRange(objFrontWindowGraphViewCXMControls);

            var objFrontWindowLayoutCXMControls = GetMIContextMenuControls(ContextMenuId.FrontWindowLayoutCXM);
            all.AddRange(objFrontWindowLayoutCXMControls);

            var objSummaryAreaCXMControls = GetMIContextMenuControls(ContextMenuId.SummaryAreaCXM);
            all.AddRange(objSummaryAreaCXMControls);

            var objSummaryFooterCXMControls = GetMIContextMenuControls(ContextMenuId.SummaryFooterCXM);
            all.AddRange(objSummaryFooterCXMControls);

            var objSummaryHeaderCXMControls = GetMIContextMenuControls(ContextMenuId.SummaryHeaderCXM);
            all.AddRange(objSummaryHeaderCXMControls);

            var objWorkspaceManagementCXMControls = GetMIContextMenuControls(ContextMenuId.WorkspaceManagementCXM);
            all.AddRange(objWorkspaceManagementCXMControls);

            var objAddWindowGerWindowSectionCXMControls = GetMIContextMenuControls(ContextMenuId.AddWindowGerWindowSectionCXM);
            all.AddRange(objAddWindowGerWindowSectionCXMControls);

            var objAddWindowMapWindowSectionCXMControls = GetMIContextMenuControls(ContextMenuId.AddWindowMapWindowSectionCXM);
            all.AddRange(objAddWindowMapWindowSectionCXMControls);

            var objApplicationGroupWindowSectionCXMControls = GetMIContextMenuControls(ContextMenuId.ApplicationGroupWindowSectionCXM);
            all.AddRange(objApplicationGroupWindowSectionCXMControls);

            var objManageWorkspaceSectionCXMControls = GetMIContextMenuControls(ContextMenuId.ManageWorkspaceSectionCXM);
            all.AddRange(objManageWorkspaceSectionCXMControls);

            var objOpenedWindowsSectionCXMControls = GetMIContextMenuControls(ContextMenuId.OpenedWindowsSectionCXM);
            all.AddRange(objOpenedWindowsSectionCXMControls);

            var objWorkspacesRecentSectionCXMControls = GetMIContextMenuControls(ContextMenuId.WorkspacesRecentSectionCXM);
            all.AddRange(objWorkspacesRecentSectionCXMControls);

            var objThumbnailSectionCXMControls = GetMIContextMenuControls(ContextMenuId.ThumbnailSectionCXM);
            all.AddRange(objThumbnailSectionCXMControls);

            var objClipboardSectionCXMControls = GetMIContextMenuControls(ContextMenuId.ClipboardSectionCXM);
            all.AddRange(objClipboardSectionCXMControls);

            var objDataWindowContentsControls = GetMIContextMenuControls(ContextMenuId.DataWindowContentsCXM);
            all.AddRange(objDataWindowContentsControls);

            var objFrontWindowBrowserCXMControls = GetMIContextMenuControls(ContextMenuId.FrontWindowBrowserCXM);
            all.AddRange(objFrontWindowBrowserCXMControls);

            var objFrontWindowCXMControls = GetMIContextMenuControls(ContextMenuId.FrontWindowCXM);
            all.AddRange(objFrontWindowCXMControls);

            var objFrontWindowLegendTile = GetMIContextMenuControls(ContextMenuId.FrontWindowLegendTile);
            all.AddRange(objFrontWindowLegendTile);

            //version 15.2
            var objLayerControlItem = GetMIContextMenuControls(ContextMenuId.LayerControlItem);
            all.AddRange(objLayerControlItem);

            var objTablesSectionCXMControls = GetMIContextMenuControls(ContextMenuId.TablesSectionCXM);
            all.AddRange(objTablesSectionCXMControls);

            var objWindowsSectionCXMControls = GetMIContextMenuControls(ContextMenuId.WindowsSectionCXM);
            all.AddRange(objWindowsSectionCXMControls);

            var objFrontWindowMapCXMControls = GetMIContextMenuControls(ContextMenuId.FrontWindowMapCXM);
            all.AddRange(objFrontWindowMapCXMControls);

            var objLayerControlCXMControls = GetMIContextMenuControls(ContextMenuId.LayerControlCXM);
            all.AddRange(objLayerControlCXMControls);
            // The result is the plain concatenation of all per-menu lists, without removing
            // duplicates.
            return all;
        }

        /// <summary>
        /// Copies the controls of one MapInfo context menu into a new list. It never returns null,
        /// so callers can pass the result straight to AddRange.
        /// </summary>
        private List<IMapInfoControl> GetMIContextMenuControls(ContextMenuId menuId)
        {
            IContextMenu contextMenu = MapInfoApplication.ContextMenus.GetContextMenu(menuId);
            // A context menu that is not available yields an empty list instead of an error, so
            // menus missing from the running MapInfo do not stop the overall scan.
            if (contextMenu.IsNull())
            {
                return new List<IMapInfoControl>();
            }
            List<IMapInfoControl> all = new List<IMapInfoControl>();

            // Controls are copied in menu order. A failure on one control is logged with the menu
            // id, and the loop carries on with the next control.
            foreach (IMapInfoControl control in contextMenu.Controls)
            {
                try
                {
                    all.Add(control);
                }
                catch (Exception e)
                {
                    ErrorHandler.Write(new Exception("Error getting controls of ContextMenu [" + menuId + "].", e));
                }
            }

            return all;
        }

        /// <summary>
        /// Walks every ribbon tab with a non-empty name and every named group in it, collects their
        /// controls recursively, and then appends all context menu controls. A failure inside one
        /// group is logged with the tab name, and the remaining groups and tabs are still scanned.
        /// </summary>
        private List<IMapInfoControl> GetMIControls()
        {
            List<IMapInfoControl> all = new List<IMapInfoControl>();

            foreach (IRibbonTab tab in MapInfoApplication.Ribbon.Tabs.Where(tab => !string.IsNullOrEmpty(tab.Name)))
            {
                foreach (IRibbonControlGroup group in tab.Groups.Where(group => !string.IsNullOrEmpty(group.Name)))
                {
                    try
                    {
                        //Goes recursively into the group and searches for all visible controls, excluding them that have an empty name.
                        List<IMapInfoControl> controls = GetMIControls(group.Controls);
                        // The recursive overload returns null for a group without controls, so
                        // both null and an empty list are skipped here.
                        if (controls != null && controls.Count > 0)
                        {
                            all.AddRange(controls);
                        }
                    }
                    catch (Exception e)
                    {
                        ErrorHandler.Write(new Exception("Error getting controls of tab [" + tab.Name + "].", e));
                    }
                }
            }
            // Context menu controls come after all ribbon controls in the result.
            all.AddRange(GetMIContextMenuControls());
            return all;
        }

        // Finds all controls from a control group excluding groups and controls that have an empty name attribute.
        private List<IMapInfoControl> GetMIControls(IMapInfoControlCollection controls)
        {
            // Returns null, not an empty list, for a missing or empty collection; every caller
            // checks for null before using the result.
            if ((controls == null) || (controls.Count == 0))
            {
                return null;
            }

            List<IMapInfoControl> allControls = new List<IMapInfoControl>();

            // Unnamed controls are skipped together with everything nested inside them. For a
            // named group, its nested controls are added before the group itself; for example,
            // group G holding A and B yields A, B, G.
            foreach (IMapInfoControl control in controls.Where(control => !string.IsNullOrEmpty(control.Name)))
            {
                IControlGroup group = control as IControlGroup;
                if (group != null)
                {
                    try
                    {
                        List<IMapInfoControl> controlsInGroup = GetMIControls(group.Controls);
                        if (controlsInGroup != null && controlsInGroup.Count > 0)
                        {
                            allControls.AddRange(controlsInGroup);
                        }
                    }
                    catch (Exception e)
                    {
                        ErrorHandler.Write(new Exception("Error getting controls of group [" + control.Name + "].", e));
                    }
                }
                // The group itself is still added even when reading its children failed and was
                // only logged.
                allControls.Add(control);
            }
            return allControls;
        }

        /// <summary>
        /// For the MapInfo application the name is used as is, with null turned into an empty
        /// string. For any other app the app string is prefixed; for example, app "X" and name
        /// "Tab" give "XTab".
        /// </summary>
        public string GetUniqueName(string name, string app)
        {
            return app == AppMapInfo ? (name ?? string.Empty) : (app + name);
        }

        public IRibbonTab GetMIRibbonTab(string name, string app = null)
        {
            // Tries the app-specific unique name first and falls back to the bare name. A tab
            // created under a prefixed name and one matching the plain name are therefore both
            // found, with the prefixed one winning.
            IRibbonTab tab = MapInfoApplication.Ribbon.Tabs.FirstOrDefault(t => t.Name.Equals(GetUniqueName(name, app)));
            if (tab == null)
            {
                tab = MapInfoApplication.Ribbon.Tabs.FirstOrDefault(t => t.Name.Equals(name));
            }
            return tab;
        }

        /// <summary>
        /// Resolves the tab again by its name, then looks for the group by the unique name built
        /// from the group's own Application and falls back to its plain name. A null tab or an
        /// unresolved tab yields null.
        /// </summary>
        public IRibbonControlGroup GetMIRibbonGroup(Group ribGroup, IRibbonTab ribTab)
        {
            if (ribTab.IsNull())
            {
                return null;
            }

            IRibbonTab tab = GetMIRibbonTab(ribTab.Name);
            IRibbonControlGroup group = tab?.Groups.FirstOrDefault(g => g.Name.Equals(GetUniqueName(ribGroup.Name, ribGroup.Application)));
            if (group.IsNull())
            {
                group = tab?.Groups.FirstOrDefault(g => g.Name.Equals(ribGroup.Name));
            }
            return group;
        }

        /// <summary>
        /// Same lookup as the Group overload, except that the given app is also used to resolve the
        /// tab and to build the group's unique name.
        /// </summary>
        public IRibbonControlGroup GetMIRibbonGroup(string name, IRibbonTab ribTab, string app)
        {
            if (ribTab.IsNull())
            {
                return null;
            }

            IRibbonTab tab = GetMIRibbonTab(ribTab.Name, app);
            IRibbonControlGroup group = tab?.Groups.FirstOrDefault(g => g.Name.Equals(GetUniqueName(name, app)));
            if (group.IsNull())
            {
                group = tab?.Groups.FirstOrDefault(g => g.Name.Equals(name));
            }
            return group;
        }

        /// <summary>
        /// The found control is cast to IControlGroup, so a control of another kind makes the cast
        /// throw. A null result passes through the cast, and null is then returned instead of a
        /// collection.
        /// </summary>
        public IMapInfoControlCollection GetMIRibbonControlGroup(string name, string app)
        {
            IControlGroup group = (IControlGroup)GetMIRibbonControl(name, app);
            return @group?.Controls;
        }

        /// <summary>
        /// The main Ribbon's controls come first, followed by those of ApplicationRibbon added
        /// through AddRangeUnique.
        /// </summary>
        private List<Control> GetControls()
        {
            List<Control> all = GetControlsList(Ribbon);
            all.AddRangeUnique(GetControlsList(ApplicationRibbon));
            return all;
        }

        /// <summary>
        /// Flattens an XML ribbon description into a list of controls in this order: controls of
        /// all tab groups, then the map mini toolbar, then each context menu. Tabs are iterated
        /// without a null check, while the mini toolbar and context menus may be absent.
        /// </summary>
        public List<Control> GetControlsList(Ribbon ribbonXml)
        {
            List<Control> all = new List<Control>();

            foreach (Tab tab in ribbonXml.Tabs)
            {
                foreach (Group group in tab.Groups)
                {
                    all.AddRange(GetControlsRecursive(@group.Controls));
                }
            }

            if (ribbonXml.MapMiniToolBar != null)
            {
                all.AddRange(GetControlsRecursive(ribbonXml.MapMiniToolBar.Controls));
            }

            if (ribbonXml.ContextMenus != null)
            {
                foreach (ContextMenu contextMenu in ribbonXml.ContextMenus)
                {
                    all.AddRange(GetControlsRecursive(contextMenu.Controls));
                }
            }

            return all;
        }

        /// <summary>
        /// Depth-first flattening in which the children of a control are added before the control
        /// itself.
        /// </summary>
        private List<Control> GetControlsRecursive(List<Control> controls)
        {
            List<Control> allControls = new List<Control>();

            foreach (Control control in controls)
            {
                if (control.Controls?.Count > 0)
                {
                    allControls.AddRange(GetControlsRecursive(control.Controls));
                }
                // Every visited control records its current Cursor as OriginalCursor. Any cursor
                // change made before this walk is therefore stored as the original one.
                control.OriginalCursor = control.Cursor;
                allControls.Add(control);
            }
            return allControls;
        }

        /// <summary>
        /// Turns an empty string into null and returns any other value unchanged.
        /// </summary>
        private string GetValue(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return null;
            }
            return value;
        }

        /// <summary>
        /// Tab and group tooltips have no key gesture and use default Requirements. Only the
        /// Control overload passes the control's key gesture and its own Requirements.
        /// </summary>
        private MapInfoRibbonToolTip CreateMIToolTip(Tab tab)
        {
            return CreateMIToolTip(tab.ToolTipDescription, tab.ToolTipText, tab.ToolTipDisabledText, tab.Caption, string.Empty, new Requirements());
        }

        private MapInfoRibbonToolTip CreateMIToolTip(Group group)
        {
            return CreateMIToolTip(group.ToolTipDescription, group.ToolTipText, group.ToolTipDisabledText, group.Caption, string.Empty, new Requirements());
        }

        private MapInfoRibbonToolTip CreateMIToolTip(Control control)
        {
            return CreateMIToolTip(control.ToolTipDescription, control.ToolTipText, control.ToolTipDisabledText, control.Caption, control.KeyGesture, new Requirements(control));
        }

        private MapInfoRibbonToolTip CreateMIToolTip(string description, string text, string disabledText, string ctrlCaption, string ctlKeyGesture, Requirements reqs)
        {
            // Without tooltip text no tooltip is created, even if a description or disabled text
            // is set.
            if (string.IsNullOrEmpty(text))
            {
                return null;
            }

            // The description falls back to the caption, and a key gesture is appended in
            // parentheses. For example, caption "Open" with gesture "Ctrl+O" gives "Open
            // (Ctrl+O)"; with no description and no caption it gives " (Ctrl+O)".
            string desc = description;
            if (string.IsNullOrEmpty(desc))
            {
                desc = ctrlCaption;
            }

            if (!string.IsNullOrEmpty(ctlKeyGesture))
            {
                desc += " (" + ctlKeyGesture + ")";
            }

            // When no explicit disabled text is given, the text is derived from the control's
            // requirements by GetDisableToolTip.
            string disable = disabledText;
            if (string.IsNullOrEmpty(disable))
            {
                disable = GetDisableToolTip(reqs);
            }

            // Rich tooltips are placed to the left of the target with a fixed offset of 230
            // horizontally and 66 vertically.
            return new MapInfoRibbonToolTip
            {
                ToolTipDescription = desc,
                ToolTipText = text,
                ToolTipDisabledText = disable,
                Placement = PlacementMode.Left,
                HorizontalOffSet = 230,
                VerticalOffSet = 66
            };
        }

        /// <summary>
        /// A plain text-only tooltip that follows the mouse, without help text, and not shown while
        /// the control is disabled. It is null when the control has no tooltip text.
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
                Placement = PlacementMode.Mouse
            };
        }

        /// <summary>
        /// Picks one disabled-text resource by priority: a front-window requirement first, then
        /// editable plus selection, editable alone, selection alone, a required table, and finally
        /// the generic text. Each specific key is requested with the generic DefaultDisabledText
        /// string as the second argument.
        /// </summary>
        private string GetDisableToolTip(Requirements reqs)
        {
            if (reqs.FrontWindow != Control.FrontWindowEnum.None)
            {
                return GetWindowTooltip(reqs);
            }
            // For example, with FrontWindow None, Editable true and Selection true, the combined
            // selection-and-editable key is chosen before either single-requirement key is
            // considered.
            if ((reqs.Editable != false) && (reqs.Selection != false))
            {
                return GetResourceString("DefaultDisabledTextRequiresSelectionEditable", GetResourceString("DefaultDisabledText"));
            }
            if (reqs.Editable)
            {
                return GetResourceString("DefaultDisabledTextRequiresLayerEditable", GetResourceString("DefaultDisabledText"));
            }
            if (reqs.Selection)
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
            // Without a front-window requirement there is no window-specific text, and an empty
            // string is returned.
            if (reqs.FrontWindow == Control.FrontWindowEnum.None)
            {
                return string.Empty;
            }

            switch (reqs.FrontWindow)
            {
                case Control.FrontWindowEnum.Map:
                    // Each window type has its own resource key. The second argument is built from
                    // the SDK's DisableTextWindow format filled with that window type's name.
                    return GetResourceString("DefaultDisabledTextRequiresFrontMap",
                        string.Format(ResourcesSDK.DisableTextWindow, ResourcesSDK.WindowTypeMap));

                case Control.FrontWindowEnum.Browser:
                    return GetResourceString("DefaultDisabledTextRequiresFrontBrowser",
                        string.Format(ResourcesSDK.DisableTextWindow, ResourcesSDK.WindowTypeBrowser));

                case Control.FrontWindowEnum.Layout:
                    return GetResourceString("DefaultDisabledTextRequiresFrontLayout",
                        string.Format(ResourcesSDK.DisableTextWindow, ResourcesSDK.WindowTypeLayout));
                default:
                    return string.Empty;
            }
        }

        #endregion Ribbon Remove

        #region Ribbon Clean Up

        /// <summary>
        /// Removes the backstage entries first, then everything defined in Ribbon, then everything
        /// defined in ApplicationRibbon.
        /// </summary>
        public void CleanUp()
        {
            RemoveBackStageTabs();
            RibbonsCleanUp(Ribbon);
            RibbonsCleanUp(ApplicationRibbon);
        }

        /// <summary>
        /// For one XML ribbon, removes its tabs first, then its context menu controls, then its map
        /// mini toolbar controls.
        /// </summary>
        public void RibbonsCleanUp(Ribbon ribbonXml)
        {
            RemoveRibbons(ribbonXml);
            RemoveContextMenus(ribbonXml);
            RemoveMiniToolbars(ribbonXml);
        }

        private void RemoveMiniToolbars(Ribbon ribbonXml)
        {
            // A null description falls back to the main Ribbon field.
            if (ribbonXml.IsNull())
            {
                ribbonXml = Ribbon;
            }

            if (ribbonXml.MapMiniToolBar.IsNotNull())
            {
                foreach (Control control in ribbonXml.MapMiniToolBar.Controls)
                {
                    // Each top-level control of the XML mini toolbar is removed from MapInfo's map
                    // mini toolbar collection.
                    RemoveRibbonControl(control, MapInfoApplication.ContextMenus.MapMiniToolBar.Controls);
                }
            }
        }

        /// <summary>
        /// Removes every control listed in the XML context menus from the matching MapInfo context
        /// menu.
        /// </summary>
        private void RemoveContextMenus(Ribbon ribbonXml)
        {
            if (ribbonXml.IsNull())
            {
                ribbonXml = Ribbon;
            }

            if (ribbonXml.ContextMenus.IsNotNull())
            {
                foreach (ContextMenu contextMenu in ribbonXml.ContextMenus)
                {
                    // The XML menu name must exactly match a ContextMenuId member; Enum.Parse
                    // throws for any other name, and the remaining menus are then not processed.
                    ContextMenuId contextId = (ContextMenuId)Enum.Parse(typeof(ContextMenuId), contextMenu.Name);
                    IContextMenu context = MapInfoApplication.ContextMenus.GetContextMenu(contextId);
                    if (context != null)
                    {
                        // A context menu entry without controls is treated as an empty list.
                        foreach (Control control in contextMenu.Controls ?? new List<Control>())
                        {
                            RemoveRibbonControl(control, context.Controls);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Removes the add-in's About section and its option group from the MapInfo backstage. Each
        /// part is removed only when it was set up before.
        /// </summary>
        private void RemoveBackStageTabs()
        {
            if (AddinAboutSection != null)
            {
                MapInfoApplication.BackStage.GetBackStageTab(BackStageTabs.About).Controls.Remove(AddinAboutSection);
            }

            if ((AddInOption != null) && !string.IsNullOrEmpty(OptionGroupName))
            {
                if (MapInfoApplication.BackStage.GetBackStageOptionTab() != null)
                {
                    IControlGroup cg = (IControlGroup)(MapInfoApplication.BackStage.GetBackStageOptionTab().Controls.FirstOrDefault(gtab => gtab.Name.Equals(OptionGroupName)));
                    // ToList takes a snapshot, so controls can be removed from cg.Controls while
                    // looping over the copy.
                    foreach (IMapInfoControl optgrp in cg.Controls.ToList())
                    {
                        cg.Controls.Remove(optgrp);
                    }
                    // The option is removed only after its group has been emptied.
                    MapInfoApplication.BackStage.GetBackStageOptionTab().RemoveOption(AddInOption, OptionGroupName);
                }
            }
        }

        private void RemoveRibbons(Ribbon ribbonXml)
        {
            if (ribbonXml == null)
            {
                ribbonXml = Ribbon;
            }

            // Each tab in the XML description is handed to the Tab overload of RemoveRibbonTab.
            foreach (Tab tab in ribbonXml.Tabs)
            {
                RemoveRibbonTab(tab);
            }
        }

        /// <summary>
        /// Removes the tab from MapInfo's ribbon and then from ApplicationRibbon. A tab that cannot
        /// be found is ignored. A RibbonControlException is rethrown unchanged; any other exception
        /// is wrapped in one carrying AddInName and the tab name.
        /// </summary>
        public void RemoveRibbonTab(string name, string application)
        {
            try
            {
                IRibbonTab tab = GetMIRibbonTab(name, application);
                if (tab != null)
                {
                    MapInfoApplication.Ribbon.Tabs.Remove(tab);
                    ApplicationRibbon.RemoveChild(name, application);
                }
            }
            catch (RibbonControlException)
            {
                throw;
            }
            catch (Exception e)
            {
                throw new RibbonControlException(AddInName, name, e);
            }
        }

        #endregion Ribbon Clean UP
    }
}
