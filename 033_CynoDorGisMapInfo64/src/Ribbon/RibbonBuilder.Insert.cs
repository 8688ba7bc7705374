/*
 * Builds and updates the MapInfo ribbon from the serialized Tab, Group and Control descriptions,
 * creating missing MapInfo tabs, groups and controls or changing the ones already present. Data
 * flows down the tree: InsertRibbonTab finds or creates the tab and passes each group to
 * InsertRibbonGroup, which passes the group's controls to the AddChildren overloads. AddChildren
 * matches each serialized control to an existing MapInfo control by name; it recurses into
 * containers and galleries, calls ModifyControl on matches and InsertControl for new ones.
 * InsertControl sets the common properties, dispatches on the MapInfo control type, then recurses
 * into the control's own children. Tab and group failures are rethrown with the item's name, while
 * control failures go to ErrorHandler so the remaining controls still get built.
 */
using CynoDor.Extensions;
using CynoDor.Gis.MapInfo64.Error;
using CynoDor.Gis.MapInfo64.Extensions;
using CynoDor.Gis.MapInfo64.Serializer;
using MapInfo.Types;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
    public partial class RibbonBuilder
    {
        #region RibbonTab

        /// <summary>
        ///     Zeigt eine neue Registerkarte an falls Visible auf True gesetzt ist
        ///     Falls Visible auf False gesetzt ist, wird die Registerkarte entfernt
        /// </summary>
        public void InsertRibbonTab(Tab ribTab)
        {
            try
            {
                // The lookup key depends on the tab: a tab named like GroupDeveloper is searched
                // as Application + "TabDeveloper" + TabDeveloperName, and every other tab by its
                // UniqueName.
                var miTab = GetMIRibbonTab(ribTab.Name.IsEqual(GroupDeveloper, true) ? ribTab.Application + "TabDeveloper" + TabDeveloperName : ribTab.UniqueName);
                // MI TAB exists
                if (miTab != null)
                {
                    if (miTab.Caption != null)
                    {
                        // The caption is only overwritten when the new one is non-empty, differs
                        // from the current one and the tab name does not contain GroupDeveloper,
                        // so developer tabs keep their existing caption.
                        if (miTab.Caption != ribTab.Caption && !string.IsNullOrEmpty(ribTab.Caption) && !ribTab.Name.ContainsIC(GroupDeveloper))
                        {
                            // When PreMi1903 is set, captions are written in upper case; the
                            // null-conditional keeps a null caption from throwing.
                            miTab.Caption = PreMi1903 ? ribTab.Caption?.ToUpper() : ribTab.Caption;
                        }
                    }

                    // A null Visible counts as a difference here, but the inner check then leaves
                    // the tab's visibility untouched, so only an explicit true or false is
                    // applied.
                    if (miTab.Visible != ribTab.Visible)  //Unnötiger Zugriff auf ribbon vermeiden !!
                    {
                        if (ribTab.Visible != null)
                        {
                            miTab.Visible = ribTab.Visible.Value;
                        }
                    }
                }
                else //MI TAB doesn't exists
                {
                    // A MapInfo-application tab that is not among the regular tabs may be a hidden
                    // contextual tab; if one is found, only its visibility is set, and the return
                    // skips the group processing below.
                    if (ribTab.IsApplicationMapInfo())  // tab is in MI group
                    {
                        //zeige versteckten MI-tab
                        var miHiddenTab = GetMIContextualRibbonTab(ribTab.Name);
                        if (miHiddenTab != null)
                        {
                            if (ribTab.Visible != null)
                            {
                                miHiddenTab.Visible = ribTab.Visible.Value;
                            }
                            return;
                        }
                    }

                    // Outside runtime mode, tabs that belong to the MapInfo application are never
                    // created, only changed when they already exist.
                    if (!IsRuntime && ribTab.IsApplicationMapInfo())
                    {
                        //keine neuen MI-tabs in MI-gruppe zulassen
                        return;
                    }

                    // A contextual tab that was not found is not created either, so only ordinary
                    // tabs are inserted.
                    if (ribTab.IsContextual == true)    // bestehende MapInfo-Tabs nicht überschreiben
                        return;

                    // create MI Tab
                    var index = GetIndex(ribTab.Index, MapInfoApplication.Ribbon.Tabs.Count, ribTab.MaxIndex);
                    // The position comes from GetIndex, which receives the requested Index, the
                    // current tab count and MaxIndex. The tab is registered under UniqueName, the
                    // same key the lookup at the top of this method uses for non-developer tabs.
                    miTab = MapInfoApplication.Ribbon.Tabs.Insert(index, ribTab.UniqueName, PreMi1903 ? ribTab.Caption?.ToUpper() : ribTab.Caption);
                    miTab.KeyTip = ribTab.KeyTip;
                    if (ribTab.Visible != null)
                        miTab.Visible = ribTab.Visible.Value;
                    // The tooltip is built from the serialized tab by CreateMIToolTip, the same
                    // helper used for groups and most controls.
                    miTab.ToolTip = CreateMIToolTip(ribTab);
                }

                // Groups are processed for both existing and newly created tabs, always against
                // the MapInfo tab found or created above.
                if (ribTab.Groups != null)
                    foreach (var ribGroup in ribTab.Groups)
                        InsertRibbonGroup(ribGroup, miTab);
            }
            catch (Exception ex)
            {
                // The original exception is kept as the inner exception, and the tab name is added
                // so the failing tab can be identified.
                throw new Exception("Error in RibbonTab " + ribTab.Name.Highlight(), ex);
            }
        }
        #endregion RibbonTab

        #region RibbonGroup

        /// <summary>
        ///     Fügt MI-Ribbon-Gruppe zu MI-Ribbon-Tab hinzu
        ///     Falls die Ribbon-Gruppe bereits existiert, wird sie verändert oder entfernt.
        /// </summary>
        public void InsertRibbonGroup(Group ribGroup, IRibbonTab miTab)
        {
            try
            {
                // Without a MapInfo tab there is nothing to attach to, so the group is skipped
                // silently.
                if (miTab == null)
                    return;

                string ribGroupName = ribGroup.Name;
                // A group whose parent is GroupDeveloper gets a derived name made of the MapInfo
                // tab name followed by AddInName.
                if (ribGroup.ParentControlName.IsEqual(GroupDeveloper, true))
                {
                    ribGroupName = miTab.Name + AddInName;
                }

                // Three lookups are tried in order: the computed group name first; then, for
                // developer groups, a group named like the tab itself or whose GetUniqueName(name,
                // AddInName) equals the tab name; for all other groups, a group named like the
                // serialized UniqueName.
                var miGroup = miTab.Groups.FirstOrDefault(t => t.Name.IsEqual(ribGroupName, true))
                           ?? (ribGroup.ParentControlName.IsEqual(GroupDeveloper, true)
                                  ? miTab.Groups.FirstOrDefault(t => t.Name.IsEqual(miTab.Name, true) || GetUniqueName(t.Name, AddInName).IsEqual(miTab.Name, true))
                                  : miTab.Groups.FirstOrDefault(t => t.Name.IsEqual(ribGroup.UniqueName, true)));

                // An existing group keeps its position and only has its caption and visibility
                // adjusted.
                if (miGroup != null)
                {
                    //existing group
                    if (miGroup.Caption != ribGroup.Caption && !string.IsNullOrEmpty(ribGroup.Caption))
                        miGroup.Caption = ribGroup.Caption;

                    // Unlike tabs, a null Visible is treated as true for groups, so an existing
                    // hidden group becomes visible unless false is given explicitly.
                    if (miGroup.Visible != ribGroup.Visible.GetValueOrDefault(true))
                        miGroup.Visible = ribGroup.Visible.GetValueOrDefault(true);
                }
                else
                {
                    // new group
                    var index = GetIndex(ribGroup.Index, miTab.Groups.Count, ribGroup.MaxIndex);
                    // New groups are stored under UniqueName, which the third lookup above matches
                    // on later runs.
                    miGroup = miTab.Groups.Insert(index, ribGroup.UniqueName, ribGroup.Caption);
                    miGroup.KeyTip = ribGroup.KeyTip;
                    miGroup.Visible = ribGroup.Visible.GetValueOrDefault(true);
                    miGroup.ToolTip = CreateMIToolTip(ribGroup);
                    // The dialog launcher of the group is always switched off for groups built
                    // here.
                    miGroup.IsLauncherVisible = false;
                    // Loading the collapsed icon is allowed to fail: the error is only logged and
                    // the group is still created and filled.
                    try
                    {
                        if (!string.IsNullOrEmpty(ribGroup.SmallIconName))
                            miGroup.CollapsedImage = GetUri(ribGroup.SmallIconName, ribGroup.IconDll);
                    }
                    catch (Exception ex)
                    {
                        ErrorHandler.Write(ex);
                    }
                }

                // Child controls are added or updated for both existing and newly inserted groups.
                if (ribGroup.Controls != null)
                    AddChildren(miGroup, ribGroup.Controls);
            }
            catch (Exception ex)
            {
                throw new Exception("Error in RibbonGroup " + ribGroup.Name.Highlight(), ex);
            }
        }
        #endregion RibbonGroup

        #region RibbonControl
        /// <summary>
        /// Creates one MapInfo control for the serialized control and returns the value of
        /// ModifyButton, ModifyRibbonMenuButton, ModifyToolButton or ModifyCheckBox, or 0 for all
        /// other types. canChangeDropdown is false when it is called from the single-child
        /// AddChildren, and then a DropDownMenuGroup is created but not modified.
        /// </summary>
        private int InsertControl(IMapInfoControlCollection controls, Control control, bool canChangeDropdown = true)
        {
            int returnValue = 0;

            try
            {
                //relative Nummern in den MI-absoluten Index umrechnen
                var miControl = GetInsertControl(controls, control);

                // If GetInsertControl yields no control, nothing else is set and the result is 0.
                if (miControl == null) return 0;

                //HorizontalAlignment = Left geht nur bei unsichtbarer MenÜleiste im gewünschten Applikationsfenster.
                try
                {
                    // Only small dropdown buttons (IsLarge false or null) are left-aligned; a
                    // failure here is logged and does not stop the rest of the setup.
                    if (!control.IsLarge.GetValueOrDefault(false) &&
                        control.Type == Serializer.Control.TypeEnum.DropDownButton)
                        miControl.HorizontalAlignment = HorizontalAlignment.Left;
                }
                catch (Exception ex)
                {
                    ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
                }

                // The control stays enabled unless RequireFlags is None and Enabled is explicitly
                // false. For example, RequireFlags None with Enabled false gives false, while any
                // other RequireFlags value gives true even with Enabled false.
                miControl.Enabled = ((control.RequireFlags == Serializer.Control.RequireFlagsEnum.None) && (control.Enabled.GetValueOrDefault(true) == true))
                    || (control.RequireFlags != Serializer.Control.RequireFlagsEnum.None);

                // A null Visible leaves the MapInfo default unchanged.
                if (control.Visible != null)
                    miControl.Visible = control.Visible.GetValueOrDefault(true);

                // Controls captioned like AutoStartMacro or AutoEndeMacro are hidden even if
                // Visible is true, which is why this runs after the visibility step above.
                if (control.Caption.IsEqual(AutoStartMacro, true) || control.Caption.IsEqual(AutoEndeMacro, true))
                {
                    miControl.Visible = false;
                }
                // Every control inserted here is marked as a quick access toolbar item, whereas
                // gallery items created further down are not.
                miControl.IsQatItem = true;

                // Menu items get the simple tooltip, separators get none, and all other types get
                // the full tooltip built by CreateMIToolTip.
                switch (control.Type)
                {
                    case Serializer.Control.TypeEnum.RibbonMenuItem:
                    case Serializer.Control.TypeEnum.ContextMenuItem:
                        miControl.ToolTip = CreateSimpleToolTip(control);
                        break;
                    case Serializer.Control.TypeEnum.RibbonSeparator:
                    case Serializer.Control.TypeEnum.MenuItemSeparator:
                    case Serializer.Control.TypeEnum.ContextMenuSeparator:
                    case Serializer.Control.TypeEnum.BackStageSeparator:
                        break;
                    default:
                        miControl.ToolTip = CreateMIToolTip(control);
                        break;
                }

                // Only a positive HelpId is written, so 0 or a negative value leaves the help
                // context unchanged.
                if (control.HelpId > 0)
                    miControl.ContextHelpIdentifier = control.HelpId;

                // The dispatch uses the type of the MapInfo control that was actually created, not
                // the serialized type, and the cast in each case depends on that match.
                switch (miControl.ControlType)
                {
                    case ControlType.RibbonButton:
                        returnValue = ModifyButton((IRibbonButtonControl)miControl, control);
                        break;
                    case ControlType.RibbonMenuItem:
                        returnValue = ModifyRibbonMenuButton((IRibbonMenuItemControl)miControl, control);
                        break;
                    case ControlType.ToolButton:
                        returnValue = ModifyToolButton((IRibbonToolButtonControl)miControl, control);
                        break;
                    case ControlType.SplitButton:
                        ModifySplitButton((IRibbonSplitControl)miControl, control);
                        // ModifyContainerButton can replace control.Controls with stack-panel
                        // wrappers, and the AddChildren call at the end of this method then reads
                        // the replaced list.
                        ModifyContainerButton(control); // add additional dropdownMenugrp
                        break;
                    case ControlType.DropDownButton:
                        ModifyDropDownButton((IRibbonDropDownControl)miControl, control);
                        ModifyContainerButton(control); // add additional dropdownMenugrp
                        break;
                    case ControlType.DropDownMenuGroup:
                        if (canChangeDropdown)
                        {
                            ModifyDropDownMenuGroup((IRibbonDropDownControl)miControl, control);
                        }
                        break;
                    case ControlType.StackPanel:
                        ModifyStackPanel((IStackPanel)miControl, control);
                        break;
                    case ControlType.ContextMenuMenuItem:
                        ModifyContextMenuItem((IContextMenuMenuItem)miControl, control);
                        break;
                    case ControlType.RibbonGalleryControl:
                        // The as-cast yields null instead of throwing if the control is not a
                        // gallery.
                        ModifyGalleryControl(miControl as IRibbonGalleryControl, control);
                        break;
                    case ControlType.CheckBoxControl:
                        returnValue = ModifyCheckBox((IRibbonCheckBox)miControl, control);
                        break;

                    // not ControlType
                    case ControlType.RibbonTab:
                    // Tab and group types need no control-level changes here.
                    case ControlType.ContextTab:
                    case ControlType.RibbonGroup:
                    case ControlType.ContextGroup:
                        break;
                }

                // Galleries take the gallery overload, which sorts children into menu items and
                // gallery groups; for any other control the as-cast gives null when it is not a
                // container, and AddChildren then returns 0.
                if (miControl is IRibbonGalleryControl miControlGal)
                {
                    AddChildren(miControlGal, control.Controls);
                }
                else
                {
                    AddChildren(miControl as IControlGroup, control.Controls);
                }
            }
            catch (Exception ex)
            {
                // Unlike tab and group errors, control errors are shown and not rethrown, so the
                // caller continues with its next control and gets the value collected so far.
                ErrorHandler.Show(new RibbonControlException(AddInName, control, ex));
                return returnValue;
            }

            return returnValue;
        }

        /// <summary>
        /// Add child controls to parent and modify/create
        /// </summary>
        public int AddChildren(IControlGroup miParent, List<Control> children)
        {
            // A null parent, a null list or an empty list adds nothing and returns 0.
            if (miParent != null && children != null && children.Count > 0)
            {
                return AddChildren(miParent.Controls, children);
            }
            return 0;
        }

        public int AddChildren(IControlGroup miParent, List<Control> children, IMapInfoControl firstdropdownMenugrp)
        {
            if (miParent != null && children != null && children.Count > 0)
            {
                // Forwards the existing dropdown menu group so that children whose Name matches it
                // are routed into it rather than inserted anew.
                return AddChildren(miParent.Controls, children, firstdropdownMenugrp);
            }
            return 0;
        }

        /// <summary>
        /// Adds or updates one child in a collection, used for a gallery's menu items. Unlike the
        /// list overload, it inserts with canChangeDropdown false and does not recurse into the
        /// children of a control that already exists.
        /// </summary>
        public void AddChildren(IMapInfoControlCollection miParentCollection, Control child)
        {
            if (miParentCollection == null) return;
            if (child == null) return;

            // Controls without an Application are assigned to this add-in before their UniqueName
            // is used for matching.
            if (string.IsNullOrEmpty(child.Application))
                child.Application = AddInName;

            var miControl = miParentCollection.FirstOrDefault(c => c.Name.IsEqual(child.UniqueName, true));
            if (miControl is null)
            {
                //Insert new MI control
                InsertControl(miParentCollection, child, false);
            }
            else
            {
                //Modify existing MI control
                if (!child.ModifyExistingControl)
                    child.Controls?.Add(Serializer.Controls.GetSeparator(0));
                else
                {
                    // Only a control flagged with ModifyExistingControl has its existing MapInfo
                    // counterpart changed.
                    ModifyControl(miControl, child);
                }
            }
        }

        /// <summary>
        /// Erstellt im GalleryGroup ein neues Galleryitem oder ändert ein bestehendes
        /// </summary>
        public void AddChildren(IRibbonGalleryControl galleryControl, List<Control> children, Control child)
        {
            // Finds or creates the gallery group for one serialized GalleryGroup and then creates
            // or modifies its items.
            if (galleryControl == null || child == null) return;

            // Unlike the other lookups, the group name is compared with plain string equality.
            var galleryGroup = (IRibbonGalleryGroup)galleryControl.Groups?.FirstOrDefault(x => x.Name == child.UniqueName);
            if (galleryGroup == null)
            {
                //Insert new MI control
                var index = GetIndex(child.Index, galleryControl.Groups?.Count ?? 0, child.MaxIndex);
                // The insert position comes from GetIndex with the group count, or 0 when the
                // gallery has no group collection. A newly created group gets a FilterIndex array
                // holding a single zero.
                galleryGroup = galleryControl.Groups?.Insert(index, child.UniqueName, child.Caption) as IRibbonGalleryGroup;
                if (galleryGroup != null)
                    galleryGroup.FilterIndex = new int[1];
            }
            if (galleryGroup == null) return;

            //if group isn't visible then ignore
            if (child.Visible != null && !child.Visible.GetValueOrDefault(true))
            {
                galleryGroup.Visible = child.Visible.GetValueOrDefault(true);
                return;
            }

            foreach (var itm in child.Controls)
            {
                var miControl = galleryGroup.Controls?.FirstOrDefault(c => c.Name.IsEqual(itm.UniqueName, true));
                if (miControl is null)
                {
                    // Create new MI control
                    var mi = GetInsertControl(galleryGroup.Controls, itm);
                    // Items for which GetInsertControl yields nothing are skipped, and the loop
                    // continues with the next item.
                    if (mi == null) continue;
                    // Same enabled rule as in InsertControl: only RequireFlags None combined with
                    // an explicit Enabled false disables the item.
                    mi.Enabled = ((itm.RequireFlags == Serializer.Control.RequireFlagsEnum.None) && (itm.Enabled.GetValueOrDefault(true) == true)) || (itm.RequireFlags != Serializer.Control.RequireFlagsEnum.None);

                    if (itm.Visible != null)
                        mi.Visible = itm.Visible.GetValueOrDefault(true);

                    if (itm.Caption.IsEqual(AutoStartMacro, true) || itm.Caption.IsEqual(AutoEndeMacro, true))
                    {
                        mi.Visible = false;
                    }
                    // Gallery items are not marked as quick access toolbar items, unlike controls
                    // created by InsertControl.
                    mi.IsQatItem = false;

                    if (itm.HelpId > 0)
                        mi.ContextHelpIdentifier = itm.HelpId;
                    // The as-cast passes null to ModifyGalleryItem if the created control is not a
                    // gallery item.
                    ModifyGalleryItem(mi as IRibbonGalleryItem, itm);
                }
                else //Modify existing MI control
                {
                    if (!itm.ModifyExistingControl)
                        itm.Controls?.Add(Serializer.Controls.GetSeparator(0));
                    else
                    {
                        ModifyControl(miControl, itm);
                    }
                }
            }
        }

        /// <summary>
        /// Sorts gallery children by their serialized type: dropdown menu groups and menu items go
        /// to the gallery's MenuItems collection, gallery groups go to the gallery-group overload,
        /// and any other type is ignored.
        /// </summary>
        public void AddChildren(IRibbonGalleryControl galleryControl, List<Control> children)
        {
            if (galleryControl == null || children == null || children.Count <= 0) return;

            foreach (Control child in children)
            {
                switch (child.Type)
                {
                    case Serializer.Control.TypeEnum.DropDownMenuGroup:
                    case Serializer.Control.TypeEnum.RibbonMenuItem:
                        //IRibbonMenuItem or IRibbonDropDownMenuGroup
                        AddChildren(galleryControl.MenuItems, child);
                        break;
                    case Serializer.Control.TypeEnum.GalleryGroup:
                        //IRibbonGalleryGroup
                        AddChildren(galleryControl, child.Controls, child);
                        break;
                }
            }
        }

        /// <summary>
        /// Add child controls to parent and modify/create
        /// </summary>
        public int AddChildren(IMapInfoControl miParent, Control ctrl)
        {
            // Wraps one control into a list for the list overload; null arguments or an empty
            // UniqueName return 0 without touching the ribbon.
            if (miParent == null) return 0;
            if (ctrl == null) return 0;

            if (StringExtensions.IsEmpty(ctrl.UniqueName)) return 0;

            var children = new List<Control>() { ctrl };
            return AddChildren(miParent as IControlGroup, children);
        }

        /// <summary>
        /// Main worker that matches each serialized child to the collection, recursing into
        /// containers and galleries and creating or modifying the rest. The returned value comes
        /// from the last child that was inserted or recursed into.
        /// </summary>
        public int AddChildren(IMapInfoControlCollection miParentCollection, List<Control> children, IMapInfoControl firstdropdownMenugrp = null)
        {
            int returnValue = 0;

            if (miParentCollection == null) return returnValue;
            if (children == null) return returnValue;
            if (children.Count <= 0) return returnValue;

            // The type of the first existing control decides whether children must be redirected
            // into an existing wrapper.
            var mipc = miParentCollection.FirstOrDefault()?.ControlType;
            if (mipc != null)
            {
                switch (mipc)
                {
                    // When the collection already starts with a DropDownMenuGroup and the first
                    // new child is not one, all children go into that first group, which is also
                    // passed as firstdropdownMenugrp. For example, plain menu items for a dropdown
                    // button end up inside its existing menu group.
                    case ControlType.DropDownMenuGroup:
                        if (children.FirstOrDefault()?.Type != Serializer.Control.TypeEnum.DropDownMenuGroup)
                        {
                            var firstControl = miParentCollection.FirstOrDefault();
                            if (firstControl != null)
                                return AddChildren(firstControl as IControlGroup, children, firstControl);
                        }

                        break;
                    // Same redirection for a collection that starts with a StackPanel, such as the
                    // wrappers made by GetDropDownMenuGroupContainer.
                    case ControlType.StackPanel:
                        if (children.FirstOrDefault()?.Type != Serializer.Control.TypeEnum.StackPanel)
                        {
                            var firstControl = miParentCollection.FirstOrDefault();
                            if (firstControl != null)
                                return AddChildren(firstControl as IControlGroup, children, firstControl);
                        }

                        break;
                }
            }

            foreach (var child in children)
            {
                switch (child.Type)
                {
                    case Serializer.Control.TypeEnum.DropDownMenuGroup:
                    case Serializer.Control.TypeEnum.WrapPanel:
                    case Serializer.Control.TypeEnum.StackPanel:
                        // Containers are matched by Name, not UniqueName, so the wrapper names
                        // generated for stack panels are found again.
                        var miDropDownMenuGroup = miParentCollection.FirstOrDefault(c => c.Name.IsEqual(child.Name, true));
                        if (miDropDownMenuGroup != null)
                        {
                            //if group isn't visible then ignore
                            if (child.Visible != null && !child.Visible.GetValueOrDefault(true))
                            {
                                miDropDownMenuGroup.Visible = child.Visible.GetValueOrDefault(true);
                                continue;
                            }

                            AddChildren(miDropDownMenuGroup as IControlGroup, child.Controls);
                            continue;
                        }

                        // A container not found in the collection can still be the redirected
                        // first dropdown group, compared by exact Name.
                        if (firstdropdownMenugrp != null && firstdropdownMenugrp.Name == child.Name)
                        {
                            //if group isn't visible then ignore
                            if (child.Visible != null && !child.Visible.GetValueOrDefault(true))
                            {
                                firstdropdownMenugrp.Visible = child.Visible.GetValueOrDefault(true);
                                continue;
                            }

                            AddChildren(firstdropdownMenugrp as IControlGroup, child.Controls);
                            continue;
                        }
                        // A container matching neither falls through and is treated like an
                        // ordinary control below.
                        break;
                    case Serializer.Control.TypeEnum.GalleryControl:
                        // Galleries found by Name are filled through the gallery overload, or just
                        // hidden when Visible is explicitly false.
                        var miGalleryControl = miParentCollection.FirstOrDefault(c => c.Name.IsEqual(child.Name, true));
                        if (miGalleryControl != null)
                        {
                            //if group isn't visible then ignore
                            if (child.Visible != null && !child.Visible.GetValueOrDefault(true))
                            {
                                miGalleryControl.Visible = child.Visible.GetValueOrDefault(true);
                                continue;
                            }
                            AddChildren(miGalleryControl as IRibbonGalleryControl, child.Controls);
                            continue;
                        }
                        break;
                }

                if (string.IsNullOrEmpty(child.Application))
                    child.Application = AddInName;

                // A child without a UniqueName ends the whole call with 0, so later children in
                // the list are not processed.
                if (child.UniqueName.IsEmpty()) return 0;

                // Ordinary controls are matched by UniqueName; a missing one is created, an
                // existing one is modified only when flagged.
                var miControl = miParentCollection.FirstOrDefault(c => c.Name.IsEqual(child.UniqueName, true));
                if (miControl == null)
                {
                    //Insert new MI control
                    returnValue = InsertControl(miParentCollection, child);
                }
                else
                {
                    //Modify existing MI control
                    if (!child.ModifyExistingControl)
                        child.Controls?.Add(Serializer.Controls.GetSeparator(0));
                    else
                    {
                        ModifyControl(miControl, child);

                        //falls child.control, wieder erneuern
                        if (miControl.ControlType == ControlType.DropDownButton)
                            ModifyContainerButton(child);
                    }

                    // Children are recursed into only when Visible is true or null; an explicit
                    // false hides the existing control and skips its children.
                    if (child.Visible.GetValueOrDefault(true))
                        returnValue = AddChildren(miControl as IControlGroup, child.Controls);
                    else
                    {
                        if (child.Visible != null)
                            miControl.Visible = child.Visible.GetValueOrDefault(true);
                    }
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Die angegebenen controls werden in ein eigenes DropMenuGroup untergebracht,
        /// welcher in dem Kopf-controls als neues (zusätzliches) Element angezeigt wird.
        /// </summary>
        private void ModifyContainerButton(Control control)
        {
            // Wraps the children only when none of them is a DropDownMenuGroup and at least one
            // exists.
            if (control.Controls == null) return;

            if (control.Controls.FirstOrDefault(c => c.Type == Serializer.Control.TypeEnum.DropDownMenuGroup) == null && control.Controls.Count > 0)
            {
                //Die angegebenen controls werden in ein eigenes DropMenuGroup untergebracht,
                //welcher in dem Kopf-controls als neues (zusätzliches) Element angezeigt wird.
                control.Controls = GetDropDownMenuGroupContainer(control);
            }
        }

        /// <summary>
        /// Groups a container's children into generated StackPanel controls, at most limitPerStack
        /// each. If the first child is already a StackPanel, the list is returned as it is.
        /// </summary>
        private List<Control> GetDropDownMenuGroupContainer(Control parentControl)
        {
            if (parentControl.Controls.Count >= 1)
            {
                if (parentControl.Controls.FirstOrDefault()?.Type != Serializer.Control.TypeEnum.StackPanel)
                {
                    int limitPerStack = 0;

                    if (limitPerStack == 0)
                    {
                        // Because limitPerStack starts at 0, it is always 99 here. For example,
                        // 150 children give two panels holding 99 and 51 controls.
                        limitPerStack = 99;
                    }

                    var returnvalue = new List<Control>();
                    var countinstack = 0;
                    // A DropDownMenuGroup with the default orientation and a caption that is
                    // neither empty nor EmptyHelpIdInDebug is switched to horizontal, which in
                    // turn makes its generated panels vertical.
                    if (parentControl.Type == Serializer.Control.TypeEnum.DropDownMenuGroup && parentControl.Orientation == default(Serializer.Control.OrientationEnum) && !parentControl.Caption.IsNullOrEmpty() && !parentControl.Caption.IsEqual(EmptyHelpIdInDebug, true))
                    {
                        parentControl.Orientation = Serializer.Control.OrientationEnum.Horizontal;
                    }

                    foreach (var controlItm in parentControl.Controls)
                    {
                        var stkgrp = returnvalue.LastOrDefault();
                        // A new panel starts when there is none yet or the current one is full,
                        // and the count restarts at 0.
                        if (stkgrp == null || countinstack >= limitPerStack)
                        {
                            countinstack = 0;
                            // Panels are named after the parent with a running number. For a
                            // parent named Tools the panels are ToolsStackPanel1, ToolsStackPanel2
                            // and so on, with Index 1, 2 matching. The StackPanel lookup in the
                            // list overload matches these names.
                            stkgrp = new Control()
                            {
                                Type = Serializer.Control.TypeEnum.StackPanel,
                                Name = $"{parentControl.Name}StackPanel{returnvalue.Count + 1}",
                                Index = returnvalue.Count + 1,   //um nachzusortieren
                                Controls = new List<Control>(),
                                Caption = string.Empty,//hide caption
                                Enabled = true,
                                Visible = true,
                                Orientation = parentControl.Orientation == Serializer.Control.OrientationEnum.Horizontal ? Serializer.Control.OrientationEnum.Vertical : Serializer.Control.OrientationEnum.Horizontal   //StackPanel need opposit Orientation
                            };
                            returnvalue.Add(stkgrp);
                        }
                        stkgrp.Controls.Add(controlItm);
                        countinstack++;
                    }

                    return returnvalue;
                }
            }

            // When the first child is already a StackPanel, or the list is empty, the original
            // list is returned unchanged.
            return parentControl.Controls;
        }
        #endregion RibbonControl
    }
}
