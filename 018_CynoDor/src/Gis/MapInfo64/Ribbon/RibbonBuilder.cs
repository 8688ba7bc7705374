/*
 * Merges a serialized ribbon description of tabs, groups and controls into the live MapInfo
 * ribbon: a tab is found or inserted first, then its groups, then each group's controls,
 * recursively. Existing MapInfo elements are matched by name and updated in place, and missing
 * ones are inserted at a position computed by GetIndex. The AddChildren overloads route containers
 * such as drop-down menu groups, stack panels and galleries to the right collection and hand other
 * controls to InsertControl or ModifyControl. Split and drop-down buttons have their child lists
 * regrouped into stack panels before those children are added. Tab and group errors are rethrown
 * with the element's name, while InsertControl reports its errors through ErrorHandler and
 * returns.
 */
using CynoDor.Gis.MapInfo64.Error;
using CynoDor.Gis.MapInfo64.Extensions;
using CynoDor.Gis.MapInfo64.Serializer;
using MapInfo.Types;
using System;
using System.Collections.Generic;
using System.Linq;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
    public partial class RibbonBuilder
    {
        /// <summary>
        /// Updates the matching MapInfo tab or creates a new one, then passes every serialized
        /// group to InsertRibbonGroup with the resulting tab. When the matched contextual tab path
        /// returns early, or the tab is skipped, no groups are processed.
        /// </summary>
        public void InsertRibbonTab(Serializer.Tab ribTab)
        {
            try
            {
                // The developer tab is looked up under a composed name built from Application,
                // "TabDeveloper" and TabDeveloperName, not under its UniqueName. Every other tab
                // is looked up by UniqueName.
                var tab = GetMIRibbonTab(ribTab.Name.IsEqual(GroupDeveloper) ? $"{ribTab.Application}TabDeveloper{TabDeveloperName}" : ribTab.UniqueName);
                if (tab != null)
                {
                    // The caption is only replaced when both captions are set and differ, and only
                    // for tabs whose name does not contain GroupDeveloper, so the developer tab
                    // keeps its existing caption.
                    if (tab.Caption != null && tab.Caption != ribTab.Caption &&
                        !string.IsNullOrEmpty(ribTab.Caption) && !ribTab.Name.ContainsIC(GroupDeveloper))
                    {
                        //Bei MapInfo versionen unter 19.2 sind die Tabs nur in GroÃŸbuchstaben sichtbar !
                        tab.Caption = PreMi1903 ? ribTab.Caption?.ToUpper() : ribTab.Caption;
                    }

                    // Visibility is only changed when the serialized tab states it. A null Visible
                    // leaves the MapInfo tab as it is.
                    if (tab.Visible != ribTab.Visible)
                    {
                        if (ribTab.Visible.HasValue)
                        {
                            tab.Visible = ribTab.Visible.Value;
                        }
                    }
                }
                else
                {
                    // A MapInfo-owned tab that is not a normal ribbon tab may be a contextual tab.
                    // If one is found, only its visibility is applied and the method returns
                    // before any groups are added.
                    if (ribTab.IsApplicationMapInfo())
                    {
                        var mapInfoTab = GetMIContextualRibbonTab(ribTab.Name);
                        if (mapInfoTab != null)
                        {
                            if (ribTab.Visible.HasValue)
                            {
                                mapInfoTab.Visible = ribTab.Visible.Value;
                            }

                            return;
                        }
                    }

                    // Outside runtime, MapInfo-owned tabs are never created, so an unmatched
                    // MapInfo tab is skipped.
                    if (!IsRuntime && ribTab.IsApplicationMapInfo())
                    {
                        return;
                    }

                    // Contextual tabs that were not found are not inserted, because Ribbon.Tabs
                    // only creates ordinary tabs.
                    if (ribTab.IsContextual == true)
                    {
                        return;
                    }

                    // GetIndex gets the requested Index, the current tab count and MaxIndex. The
                    // new tab is then inserted under UniqueName, and the caption is uppercased
                    // again for versions before 19.3.
                    var index = GetIndex(ribTab.Index, MapInfoApplication.Ribbon.Tabs.Count, ribTab.MaxIndex);
                    tab = MapInfoApplication.Ribbon.Tabs.Insert(index, ribTab.UniqueName, PreMi1903 ? ribTab.Caption?.ToUpper() : ribTab.Caption);
                    tab.KeyTip = ribTab.KeyTip;
                    if (ribTab.Visible.HasValue)
                    {
                        tab.Visible = ribTab.Visible.Value;
                    }

                    tab.ToolTip = CreateMIToolTip(ribTab);
                }

                // Groups are merged into the tab whether it was found or newly created.
                if (ribTab.Groups != null)
                {
                    foreach (var group in ribTab.Groups)
                    {
                        InsertRibbonGroup(group, tab);
                    }
                }
            }
            catch (Exception exception)
            {
                // The original exception is kept as the inner exception, and the message names the
                // tab so the failing entry can be found in the ribbon description.
                throw new Exception($"Error in RibbonTab {ribTab.Name.Highlight()}", exception);
            }
        }

        /// <summary>
        /// Finds or creates the MapInfo group for a serialized group inside the given tab, applies
        /// caption and visibility, and then adds its controls. A null tab is ignored silently,
        /// which covers tabs that InsertRibbonTab did not resolve.
        /// </summary>
        public void InsertRibbonGroup(Serializer.Group ribGroup, IRibbonTab miTab)
        {
            try
            {
                if (miTab == null) return;

                var ribAddinGroup = ribGroup.Name;
                // Groups placed under the developer parent are named after the tab plus AddInName,
                // so each add-in gets its own group on the shared developer tab.
                if (ribGroup.ParentControlName.IsEqual(GroupDeveloper))
                {
                    ribAddinGroup = miTab.Name + AddInName;
                }

                var miGroup = miTab.Groups.FirstOrDefault(t => t.Name.IsEqual(ribAddinGroup));

                // If the developer group is still missing, a group named like the tab itself is
                // accepted, directly or after GetUniqueName with AddInName. Any other group falls
                // back to matching by UniqueName.
                if (miGroup == null && ribGroup.ParentControlName.IsEqual(GroupDeveloper))
                {
                    miGroup = miTab.Groups.FirstOrDefault(t => t.Name.IsEqual(miTab.Name)
                                                               || GetUniqueName(t.Name, AddInName).IsEqual(miTab.Name));
                }
                else if (miGroup == null) miGroup = miTab.Groups.FirstOrDefault(t => t.Name.IsEqual(ribGroup.UniqueName));

                if (miGroup != null)
                {
                    if (miGroup.Caption != ribGroup.Caption && !string.IsNullOrEmpty(ribGroup.Caption))
                    {
                        miGroup.Caption = ribGroup.Caption;
                    }

                    // A null Visible counts as visible here, so an existing hidden group is shown
                    // again unless the description says false.
                    if (miGroup.Visible != (ribGroup.Visible ?? true))
                    {
                        miGroup.Visible = ribGroup.Visible ?? true;
                    }
                }
                else
                {
                    // The insert position comes from GetIndex using the group's Index, the current
                    // group count and MaxIndex.
                    var index = GetIndex(ribGroup.Index,
                        miTab.Groups.Count,
                        ribGroup.MaxIndex);
                    miGroup = miTab.Groups.Insert(index, ribGroup.UniqueName, ribGroup.Caption);
                    miGroup.KeyTip = ribGroup.KeyTip;
                    miGroup.Visible = ribGroup.Visible ?? true;
                    miGroup.ToolTip = CreateMIToolTip(ribGroup);
                    // The dialog launcher is always hidden on inserted groups.
                    miGroup.IsLauncherVisible = false;
                    // A failing collapsed-image lookup is only logged, so a bad icon name or icon
                    // DLL does not stop the group from being created.
                    try
                    {
                        if (!string.IsNullOrEmpty(ribGroup.SmallIconName))
                            miGroup.CollapsedImage = GetUri(ribGroup.SmallIconName, ribGroup.IconDll);
                    }
                    catch (Exception exception)
                    {
                        ErrorHandler.Write(exception);
                    }
                }

                // Controls are added for both existing and new groups. A null Controls list means
                // the group stays as it is.
                if (ribGroup.Controls != null)
                {
                    AddChildren(miGroup, ribGroup.Controls);
                }
            }
            catch (Exception exception)
            {
                throw new Exception($"Error in RibbonGroup {ribGroup.Name.Highlight()}", exception);
            }
        }

        /// <summary>
        /// Creates one MapInfo control through GetInsertControl, applies the common properties,
        /// dispatches to the Modify method for its actual MapInfo control type, and then adds its
        /// children. It returns the value of ModifyButton, ModifyRibbonMenuButton, ModifyToolButton
        /// or ModifyCheckBox, and 0 for other types or when no control was created.
        /// </summary>
        private int InsertControl(IMapInfoControlCollection controls, Control control, bool canChangeDropdown = true)
        {
            var retVal = 0;
            try
            {
                var miControl = GetInsertControl(controls, control);
                if (miControl == null)
                {
                    return retVal;
                }

                try
                {
                    // Small drop-down buttons are left-aligned. A failure here is logged
                    // separately so the rest of the setup still runs.
                    if (control.IsLarge.GetValueOrDefault() == false && control.Type == Control.TypeEnum.DropDownButton)
                    {
                        miControl.HorizontalAlignment = System.Windows.HorizontalAlignment.Left;
                    }
                }
                catch (Exception exception)
                {
                    ErrorHandler.Write(new RibbonControlException(AddInName, control, exception));
                }

                // A control with nonzero RequireFlags always starts enabled. Otherwise Enabled is
                // used, and null counts as true.
                miControl.Enabled = control.RequireFlags != 0 || control.Enabled.GetValueOrDefault(true);
                if (control.Visible.HasValue)
                {
                    miControl.Visible = control.Visible.GetValueOrDefault(true);
                }

                // Controls captioned with the auto-start or auto-end macro name are always hidden,
                // overriding Visible.
                if (control.Caption.IsEqual(AutoStartMacro) ||
                    control.Caption.IsEqual(AutoEndeMacro))
                {
                    miControl.Visible = false;
                }

                miControl.IsQatItem = true;

                // Menu items get the simple tooltip, the four separator kinds get none, and every
                // other type gets the full MapInfo tooltip.
                switch (control.Type)
                {
                    case Control.TypeEnum.RibbonMenuItem:
                    case Control.TypeEnum.ContextMenuItem:
                        miControl.ToolTip = CreateSimpleToolTip(control);
                        break;
                    case Control.TypeEnum.RibbonSeparator:
                        break;
                    case Control.TypeEnum.ContextMenuSeparator:
                        break;
                    case Control.TypeEnum.MenuItemSeparator:
                        break;
                    case Control.TypeEnum.BackStageSeparator:
                        break;
                    default:
                        miControl.ToolTip = CreateMIToolTip(control);
                        break;
                }

                if (control.HelpId > 0)
                {
                    miControl.ContextHelpIdentifier = control.HelpId;
                }

                // The dispatch uses the type MapInfo actually created, not the serialized Type, so
                // the casts match the real interface.
                switch (miControl.ControlType)
                {
                    case ControlType.RibbonButton:
                        retVal = ModifyButton((IRibbonButtonControl)miControl, control, false);
                        break;
                    case ControlType.RibbonMenuButton:
                        retVal = ModifyRibbonMenuButton((IRibbonMenuItemControl)miControl, control, false);
                        break;
                    case ControlType.RibbonToolButton:
                        retVal = ModifyToolButton((IRibbonToolButtonControl)miControl, control, false);
                        break;
                    // For split and drop-down buttons, ModifyContainerButton runs before the
                    // AddChildren call below, so the serialized children are already regrouped
                    // into stack panels when they are inserted.
                    case ControlType.SplitButton:
                        ModifySplitButton((IRibbonSplitControl)miControl, control, false);
                        ModifyContainerButton(control);
                        break;
                    case ControlType.DropDownButton:
                        ModifyDropDownButton((IRibbonDropDownControl)miControl, control);
                        ModifyContainerButton(control);
                        break;
                    // canChangeDropdown is false when called from the single-child AddChildren, so
                    // drop-down menu groups reached that way are created but not modified.
                    case ControlType.RibbonMenuDropDownControl:
                        if (canChangeDropdown) ModifyDropDownMenuGroup((IRibbonDropDownControl)miControl, control);
                        break;
                    case ControlType.StackPanel:
                        ModifyStackPanel((IStackPanel)miControl, control);
                        break;
                    case ControlType.ContextMenuMenuItem:
                        ModifyContextMenuItem((IContextMenuMenuItem)miControl, control, false);
                        break;
                    case ControlType.RibbonGalleryControl:
                        ModifyGalleryControl(miControl as IRibbonGalleryControl, control);
                        break;
                    case ControlType.RibbonCheckBox:
                        retVal = ModifyCheckBox((IRibbonCheckBox)miControl, control);
                        break;
                    case ControlType.ContextMenuButton:
                        break;
                    case ControlType.RibbonTab:
                        break;
                    case ControlType.BackStageTabRadioButton:
                        break;
                    case ControlType.RibbonGroup:
                        break;
                }

                // Galleries need their own AddChildren overload because their children live in
                // MenuItems and Groups. Every other control is treated as a control group, and a
                // control that is not one makes AddChildren return 0.
                if (miControl is IRibbonGalleryControl rgc)
                {
                    AddChildren(rgc, control.Controls);
                }
                else
                {
                    AddChildren(miControl as IControlGroup, control.Controls);
                }
            }
            catch (Exception exception)
            {
                // Errors are shown rather than rethrown, so one broken control does not abort the
                // rest of the group. The return value is whatever retVal held when the error
                // occurred.
                ErrorHandler.Show(new RibbonControlException(AddInName, control, exception));
            }

            return retVal;
        }

        /// <summary>
        /// Returns 0 when the parent is null or there are no children. Otherwise it delegates to
        /// the collection overload.
        /// </summary>
        public int AddChildren(IControlGroup miParent, List<Control> children)
        {
            if (miParent != null && children != null && children.Count > 0)
            {
                return AddChildren(miParent.Controls, children);
            }

            return 0;
        }

        /// <summary>
        /// Same as the overload above, but forwards firstdropdownMenugrp so that children naming
        /// that container are merged into it.
        /// </summary>
        public int AddChildren(IControlGroup miParent, List<Control> children, IMapInfoControl firstdropdownMenugrp)
        {
            if (miParent != null && children != null && children.Count > 0)
            {
                return AddChildren(miParent.Controls, children, firstdropdownMenugrp);
            }

            return 0;
        }

        /// <summary>
        /// Adds a single child to a collection, which the gallery code uses for its menu items. The
        /// child takes AddInName as its Application when none is set.
        /// </summary>
        public void AddChildren(IMapInfoControlCollection miParentCollection, Control child)
        {
            if (miParentCollection == null || child == null) return;

            if (string.IsNullOrEmpty(child.Application))
            {
                child.Application = AddInName;
            }

            var miControl = miParentCollection.FirstOrDefault(c => c.Name.IsEqual(child.UniqueName));
            if (miControl == null)
            {
                // New controls are inserted with canChangeDropdown set to false.
                InsertControl(miParentCollection, child, false);
            }
            else
            {
                // An existing control is only changed when ModifyExistingControl is set. Otherwise
                // it stays as is, and a separator is appended to the child's own Controls list if
                // that list exists.
                if (!child.ModifyExistingControl)
                {
                    child.Controls?.Add(Controls.GetSeparator());
                }
                else
                {
                    ModifyControl(miControl, child);
                }
            }
        }

        /// <summary>
        /// Merges one serialized gallery group and its items into a gallery control. Items are
        /// matched by UniqueName inside the group.
        /// </summary>
        public void AddChildren(IRibbonGalleryControl galleryControl, List<Control> children, Control child)
        {
            if (galleryControl == null || child == null) return;

            // Gallery groups are matched and inserted under Name.
            var miGroup = (IRibbonGalleryGroup)galleryControl.Groups.FirstOrDefault(x => x.Name == child.Name);
            // A missing group is inserted at a GetIndex position bounded by the gallery's current
            // group count and gets a FilterIndex of {0}.
            if (miGroup == null)
            {
                // The index limit here is the number of groups in the gallery.
                var index = GetIndex(child.Index,
                    galleryControl.Groups.Count,
                    child.MaxIndex);
                miGroup = galleryControl.Groups.Insert(index, child.Name, child.Caption) as IRibbonGalleryGroup;
                if (miGroup != null) miGroup.FilterIndex = new[] { 0 };
            }

            if (miGroup == null) return;
            // An explicit Visible of false hides the group and skips all of its items. A true or
            // null value leaves the group's visibility unchanged.
            if (child.Visible.HasValue)
            {
                if (!child.Visible.GetValueOrDefault(true))
                {
                    miGroup.Visible = child.Visible.GetValueOrDefault(true);
                    return;
                }
            }

            // New items follow the same Enabled, Visible, macro and help rules as InsertControl,
            // but they are not quick-access items and get their settings from ModifyGalleryItem
            // instead of a tooltip and type dispatch.
            foreach (var control in child.Controls)
            {
                var miControl = miGroup.Controls.FirstOrDefault(c => c.Name.IsEqual(control.UniqueName));
                if (miControl == null)
                {
                    var miCtrl = GetInsertControl(miGroup.Controls, control);
                    if (miCtrl == null) continue;
                    miCtrl.Enabled = control.RequireFlags != 0 || control.Enabled.GetValueOrDefault(true);
                    if (control.Visible.HasValue)
                    {
                        miCtrl.Visible = control.Visible.GetValueOrDefault(true);
                    }

                    if (control.Caption.IsEqual(AutoStartMacro) ||
                        control.Caption.IsEqual(AutoEndeMacro))
                    {
                        miCtrl.Visible = false;
                    }

                    miCtrl.IsQatItem = false;

                    if (control.HelpId > 0)
                    {
                        miCtrl.ContextHelpIdentifier = control.HelpId;
                    }

                    ModifyGalleryItem(miCtrl as IRibbonGalleryItem, control);
                }
                else
                {
                    // Existing items are handled as in the single-child AddChildren: they are
                    // modified only when ModifyExistingControl is set, and otherwise a separator
                    // is appended to the item's Controls list.
                    if (!control.ModifyExistingControl)
                    {
                        control.Controls?.Add(Controls.GetSeparator());
                    }
                    else
                    {
                        ModifyControl(miControl, control);
                    }
                }
            }
        }

        /// <summary>
        /// Fills a gallery control with its menu items and gallery groups
        /// </summary>
        /// <param name="galleryControl"></param>
        /// <param name="children"></param>
        public void AddChildren(IRibbonGalleryControl galleryControl, List<Control> children)
        {
            if (galleryControl == null || children == null || children.Count <= 0) return;

            foreach (var control in children)
            {
                // Menu items and drop-down menu groups go into the gallery's MenuItems, and
                // gallery groups go into its Groups. Children of any other type are ignored.
                switch (control.Type)
                {
                    case Control.TypeEnum.RibbonMenuItem:
                    case Control.TypeEnum.DropDownMenuGroup:
                        AddChildren(galleryControl.MenuItems, control);
                        break;
                    case Control.TypeEnum.GalleryGroup:
                        AddChildren(galleryControl, control.Controls, control);
                        break;
                }
            }
        }

        /// <summary>
        /// Wraps one control into a list so that a single control can be merged under an existing
        /// MapInfo parent. It returns 0 when either argument is null, when the UniqueName is empty,
        /// or when the parent is not a control group.
        /// </summary>
        public int AddChildren(IMapInfoControl miParent, Control ctrl)
        {
            if (miParent != null && ctrl != null)
            {
                if (ctrl.UniqueName.IsEmpty()) return 0;
                return AddChildren(miParent as IControlGroup, new List<Control>()
                {
                    ctrl
                });
            }

            return 0;
        }

        /// <summary>
        /// Main merge routine for a list of children. It first redirects the list into a wrapping
        /// container when needed, then handles each child as a container merge, an insert or an
        /// update. The result is the value from the last child that was inserted or updated, or 0.
        /// </summary>
        public int AddChildren(IMapInfoControlCollection miParentCollection, List<Control> children,
            IMapInfoControl firstdropdownMenugrp = null)
        {
            int retVal = 0;
            if (miParentCollection != null && children != null && children.Count > 0)
            {
                // The first element of the collection decides whether the children have to be
                // redirected into an existing container.
                var controlType = miParentCollection.FirstOrDefault()?.ControlType;
                if (controlType != null)
                {
                    switch (controlType.Value)
                    {
                        // Example: if the collection's first element is a menu drop-down control
                        // and the first child is a plain menu item, all children go into that
                        // drop-down control's own Controls, with it passed as
                        // firstdropdownMenugrp. Stack panels are handled the same way when the
                        // first child is not itself a stack panel.
                        case ControlType.RibbonMenuDropDownControl
                            when children.FirstOrDefault()?.Type != Control.TypeEnum.DropDownMenuGroup:
                        case ControlType.StackPanel
                            when children.FirstOrDefault()?.Type != Control.TypeEnum.StackPanel:
                            {
                                var firstMC = miParentCollection.FirstOrDefault();
                                if (firstMC != null)
                                {
                                    return AddChildren(firstMC as IControlGroup, children, firstMC);
                                }

                                break;
                            }
                    }
                }

                foreach (var child in children)
                {
                    // Containers are matched by Name, not UniqueName, and are merged into rather
                    // than recreated. An unmatched container falls through to normal insertion
                    // below.
                    switch (child.Type)
                    {
                        case Control.TypeEnum.DropDownMenuGroup:
                        case Control.TypeEnum.StackPanel:
                        case Control.TypeEnum.WrapPanel:
                            {
                                var miControl =
                                    miParentCollection.FirstOrDefault(c =>
                                        c.Name.IsEqual(child.Name));
                                if (miControl != null)
                                {
                                    // A visible or unspecified container gets its children merged.
                                    // An explicit false only hides it, and its children are left
                                    // untouched.
                                    if (child.Visible.GetValueOrDefault(true))
                                    {
                                        AddChildren(miControl as IControlGroup, child.Controls);
                                    }
                                    else if (child.Visible != null)
                                    {
                                        miControl.Visible = child.Visible.GetValueOrDefault(true);
                                    }

                                    continue;
                                }

                                // A container named like the redirect target is merged into that
                                // target, even though the target belongs to the parent collection
                                // and not to this one.
                                if (firstdropdownMenugrp != null && firstdropdownMenugrp.Name == child.Name)
                                {
                                    if (child.Visible.GetValueOrDefault(true))
                                    {
                                        AddChildren(firstdropdownMenugrp as IControlGroup, child.Controls);
                                    }
                                    else if (child.Visible != null)
                                    {
                                        firstdropdownMenugrp.Visible = child.Visible.GetValueOrDefault(true);
                                    }

                                    continue;
                                }

                                break;
                            }
                        // Existing galleries are filled through the gallery overload, and a
                        // missing gallery falls through to InsertControl.
                        case Control.TypeEnum.GalleryControl:
                            {
                                var miControl =
                                    miParentCollection.FirstOrDefault(c => c.Name.IsEqual(child.Name));
                                if (miControl != null)
                                {
                                    if (child.Visible.GetValueOrDefault(true))
                                    {
                                        AddChildren(miControl as IRibbonGalleryControl, child.Controls);
                                    }
                                    else if (child.Visible != null)
                                    {
                                        miControl.Visible = child.Visible.GetValueOrDefault(true);
                                    }

                                    continue;
                                }

                                break;
                            }
                    }

                    if (string.IsNullOrEmpty(child.Application))
                    {
                        child.Application = AddInName;
                    }

                    // An empty UniqueName ends the whole call with 0, so the children after it are
                    // not processed either.
                    if (child.UniqueName.IsEmpty()) return 0;
                    var existingControl = miParentCollection.FirstOrDefault(c => c.Name.IsEqual(child.UniqueName));
                    if (existingControl == null)
                    {
                        // InsertControl adds the new control's children itself, so there is no
                        // AddChildren call on this path.
                        retVal = InsertControl(miParentCollection, child);
                    }
                    else
                    {
                        if (!child.ModifyExistingControl)
                        {
                            child.Controls?.Add(Controls.GetSeparator());
                        }
                        else
                        {
                            ModifyControl(existingControl, child);
                            // An existing drop-down button gets the same stack-panel regrouping as
                            // a new one before its children are merged.
                            if (existingControl.ControlType == ControlType.DropDownButton)
                            {
                                ModifyContainerButton(child);
                            }
                        }

                        // For an existing control, its children are merged unless Visible is
                        // explicitly false, in which case the control is hidden instead.
                        if (child.Visible.GetValueOrDefault(true))
                        {
                            retVal = AddChildren(existingControl as IControlGroup, child.Controls);
                        }
                        else if (child.Visible != null)
                        {
                            existingControl.Visible = child.Visible.GetValueOrDefault(true);
                        }
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Replaces a button's child list with stack-panel containers unless the list is empty or
        /// already contains a drop-down menu group. A null list is left as is.
        /// </summary>
        private void ModifyContainerButton(Control control)
        {
            if (control.Controls == null) return;
            if (control.Controls.FirstOrDefault(c => c.Type == Control.TypeEnum.DropDownMenuGroup) == null &&
                control.Controls.Count > 0)
            {
                control.Controls = GetDropDownMenuGroupContainer(control);
            }
        }

        /// <summary>
        /// Splits the parent's children into stack panels holding at most 99 controls each. The
        /// list is returned unchanged when its first element is already a stack panel.
        /// </summary>
        private List<Control> GetDropDownMenuGroupContainer(Control parentControl)
        {
            if (parentControl.Controls.Count >= 1 && parentControl.Controls.FirstOrDefault()?.Type != Control.TypeEnum.StackPanel)
            {
                var controlCount = 0;
                if (controlCount == default)
                {
                    controlCount = 99;
                }

                var controls = new List<Control>();
                var count = 0;
                // A captioned drop-down menu group with no orientation set is switched to
                // horizontal, which makes its generated panels vertical. A caption equal to
                // EmptyHelpIdInDebug does not count.
                if (parentControl.Type == Control.TypeEnum.DropDownMenuGroup &&
                    parentControl.Orientation == default(Control.OrientationEnum) &&
                    !parentControl.Caption.IsNullOrEmpty() && !parentControl.Caption.IsEqual(EmptyHelpIdInDebug))
                {
                    //Button in StackPanel
                    parentControl.Orientation = Control.OrientationEnum.Horizontal;
                }

                foreach (var subControl in parentControl.Controls)
                {
                    var subContainer = controls.LastOrDefault();
                    // A new panel starts with the first child and after every 99 children.
                    // Example: 150 children give StackPanel1 with 99 controls and StackPanel2 with
                    // 51, with Index values 1 and 2 and names prefixed by the parent's Name.
                    if (subContainer == null || count >= controlCount)
                    {
                        count = 0;
                        // Each panel is visible, enabled and has an empty caption. Its orientation
                        // is vertical for a horizontal parent and horizontal for any other parent.
                        subContainer = new Control
                        {
                            Type = Control.TypeEnum.StackPanel,
                            Name = $"{parentControl.Name}StackPanel{controls.Count + 1}",
                            Index = controls.Count + 1,
                            Controls = new List<Control>(),
                            Caption = string.Empty,
                            Enabled = true,
                            Visible = true,
                            Orientation = parentControl.Orientation == Control.OrientationEnum.Horizontal
                                ? Control.OrientationEnum.Vertical
                                : Control.OrientationEnum.Horizontal
                        };
                        controls.Add(subContainer);
                    }

                    subContainer.Controls.Add(subControl);
                    count += 1;
                }


                return controls;
            }

            // Reached when the first child is a stack panel or the list is empty, so already
            // grouped lists pass through unchanged.
            return parentControl.Controls;
        }
    }
}
