/*
 * Applies runtime changes to ribbon controls, groups and tabs looked up by name, and keeps a set
 * of shared state fields in step with MapInfo application events. The state fields are TableOpen,
 * TableOpenInFrontMapper, EditableLayer, EditableLayerInMapper, SelectionBaseTable and
 * FrontWindowType. SetCommandDefaults rebuilds that state from the catalog and the front document
 * window, while the MapInfo event handlers update it one change at a time and then call
 * PrintRequirements. Ribbon and WPF control handlers either raise a CommandEventArgs with the
 * clicked parameter or call a MapBasic subroutine. Those subroutine arguments come from a
 * comma-separated template stored in the control's Tag.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Controls;
using System.Windows.Input;
using System.Xml.Serialization;
using CynoDor.Gis.MapInfo64.Licensing;
using MapInfo.Types.Data;
using CynoDor.Gis.MapInfo64.Command;
using CynoDor.Gis.MapInfo64.Error;
using CynoDor.Gis.MapInfo64.Extensions;
using CynoDor.Gis.MapInfo64.Ribbon;
using CynoDor.Gis.MapInfo64.Serializer;
using static CynoDor.Gis.MapInfo64.Serializer.Control;
using Group = CynoDor.Gis.MapInfo64.Serializer.Group;
using Control = CynoDor.Gis.MapInfo64.Serializer.Control;
using MapInfo.Types;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
    public partial class RibbonBuilder
    {
        /// <summary>
        /// Signature for handlers of command events raised from ribbon button clicks, such as the
        /// one OnButtonClick triggers through OnCommandEvent.
        /// </summary>
        public delegate void CommandEventHandler(object sender, CommandEventArgs e);

        #region Constructor

        /// <summary>
        /// Event data for a ribbon command, pairing the clicked control's info with the function
        /// name, which OnButtonClick takes from the click parameter's ToString().
        /// </summary>
        public class CommandEventArgs : EventArgs
        {
            public CmdControlInfo ControlInfo { get; }

            public string FunctionName { get; }

            public CommandEventArgs(CmdControlInfo controlInfo, string funcName)
            {
                ControlInfo = controlInfo;
                FunctionName = funcName;
            }
        }

        #endregion Constructor

        #region Alter Ribbon Functions

        /// <summary>
        /// A null or None flag leaves visibility unchanged. The name is tried as a control, then as
        /// a group, then as a tab, and the first match wins, so a control name never reaches the
        /// group or tab lookups.
        /// </summary>
        public void AlterControlVisible(string controlName, BoolEnum? flag)
        {
            if (flag == null || flag == BoolEnum.None)
            {
                return;
            }

            // GetValueOrDefault turns a null result from ToBool into false, so the target is
            // hidden in that case.
            var visible = flag.ToBool().GetValueOrDefault();

            var button = GetMapInfoControl(controlName);
            if (button != null)
            {
                button.Visible = visible;
                return;
            }

            var controlGroup = GetMapInfoRibbonGroup(controlName);
            if (controlGroup != null)
            {
                controlGroup.Visible = visible;
                return;
            }

            var ribbonTab = GetMapInfoRibbonTab(controlName);
            if (ribbonTab != null)
            {
                ribbonTab.Visible = visible;

                // For a tab, the entry of the same name in ApplicationRibbon.Tabs is updated too,
                // so the live MapInfo tab and the ribbon description agree; the method returns
                // quietly when that entry is missing.
                var tabExist = ApplicationRibbon.Tabs.FirstOrDefault(c => c.Name.IsEqual(controlName));
                if (tabExist == null)
                {
                    return;
                }

                tabExist.Visible = visible;
            }
        }

        /// <summary>
        /// Only toggle buttons are changed. A name that does not resolve to an
        /// IRibbonButtonControl, a null flag, or a flag other than True or False leaves the
        /// selection as it was.
        /// </summary>
        public void AlterControlSelect(string controlName, BoolEnum? flag)
        {
            var button = GetMapInfoControl(controlName) as IRibbonButtonControl;
            if (button == null || flag == null) return;
            if (button.IsToggle)
            {
                switch (flag.Value)
                {
                    case BoolEnum.True:
                        button.IsSelected = true;
                        break;

                    case BoolEnum.False:
                        button.IsSelected = false;
                        break;
                }
            }
        }

        /// <summary>
        /// Lookups through this helper are scoped to AddInName, unlike AlterControlCursor and
        /// GetRibbonGroup, which pass a null add-in name.
        /// </summary>
        public IMapInfoControl GetMapInfoControl(string controlName)
        {
            return GetMIRibbonControl(controlName, AddInName);
        }

        /// <summary>Alter ribbon control</summary>
        /// <param name="control">Control</param>
        /// <param name="isModify">Flag if control to be modified</param>
        public void AlterControl(Control control, bool isModify = false)
        {
            //* Find ribbon button to enable disable
            
            var button = GetMapInfoControl(control.Name);
            
            // A name with no matching MapInfo control makes the whole call a no-op.
            if (button != null)
            {
                // An empty caption in the descriptor keeps the current caption, so descriptors can
                // omit captions without blanking them.
                if (!button.Caption.IsEqual(control.Caption) && !string.IsNullOrEmpty(control.Caption))
                {
                    button.Caption = control.Caption;
                }

                // control.Visible is nullable, so a null value never equals the bool and always
                // enters this block; the inner null check then stops it from assigning anything.
                // The same holds for Enabled below.
                if (button.Visible != control.Visible)
                {
                    if (control.Visible != null) button.Visible = control.Visible.Value;
                }

                if (button.Enabled != control.Enabled)
                {
                    if (control.Enabled != null) button.Enabled = control.Enabled.Value;
                }

                // Common properties are applied first, then type-specific changes. The direct
                // casts below throw InvalidCastException if the live control is not of the type
                // the descriptor declares.
                switch (control.Type)
                {
                    // These types have no type-specific settings, so they return after the common
                    // caption, visibility and enabled updates.
                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.RibbonButtonPanel:
                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.RibbonSeparator:
                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.ContextMenuSeparator:
                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.MenuItemSeparator:
                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.GalleryItem:
                        return;

                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.Button:
                        ModifyButton((IRibbonButtonControl)button, control, isModify);
                        break;

                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.RibbonMenuItem:
                        ModifyRibbonMenuButton((IRibbonMenuItemControl)button, control, isModify);
                        break;

                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.ToolButton:
                        ModifyToolButton((IRibbonToolButtonControl)button, control, isModify);
                        break;

                    // Split and drop-down buttons get their own settings applied first, then
                    // ModifyContainerButton, which receives only the descriptor.
                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.SplitButton:
                        ModifySplitButton((IRibbonSplitControl)button, control);
                        ModifyContainerButton(control);
                        break;

                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.DropDownButton:
                        ModifyDropDownButton((IRibbonDropDownControl)button, control);
                        ModifyContainerButton(control);
                        break;

                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.DropDownMenuGroup:
                        ModifyDropDownMenuGroup((IRibbonDropDownControl)button, control);
                        break;

                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.StackPanel:
                        ModifyStackPanel((IStackPanel)button, control);
                        break;

                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.ContextMenuItem:
                        ModifyContextMenuItem((IContextMenuMenuItem)button, control, isModify);
                        break;

                    // This case and the gallery group case use "as" casts, so a control of another
                    // type is skipped silently instead of throwing.
                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.GalleryControl:

                        (button as IRibbonGalleryControl)?.AddFilter("");
                        break;

                    // Adds index 0 to the gallery group's FilterIndex collection on every call,
                    // with no check for an existing entry.
                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.GalleryGroup:

                        (button as IRibbonGalleryGroup)?.FilterIndex.Add(0);
                        break;

                    case CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum.CheckBox:
                        ModifyCheckBox((IRibbonCheckBox)button, control);
                        break;
                }
            }
        }

        /// <summary>
        /// Returns null when ribTab is null or its MapInfo tab is not found. The group is matched
        /// first by its name qualified with AddInName, then by ribGroup.UniqueName, and a missing
        /// group is created.
        /// </summary>
        public IRibbonControlGroup GetRibbonGroup(Group ribGroup, IRibbonTab ribTab)
        {
            if (ribTab == null)
            {
                return null;
            }

            // The tab lookup uses a null add-in name, while the group match below uses AddInName.
            const string addInName = null;

            //* Find Ribbon object
            var miTab = GetMIRibbonTab(ribTab.Name, addInName);
            if (miTab != null)
            {
                var miGrp = miTab.Groups.FirstOrDefault(t => t.Name.IsEqual(GetUniqueName(ribGroup.Name, AddInName))) ??
                            miTab.Groups.FirstOrDefault(t => t.Name.IsEqual(ribGroup.UniqueName));
                if (miGrp == null)
                {
                    // The insert position is clamped to the end of the list. For example, Index 5
                    // with 3 existing groups inserts at 3, and Index 1 inserts at 1. Visibility
                    // from the descriptor is applied only to a newly created group.
                    miGrp = miTab.Groups.Insert((ribGroup.Index < miTab.Groups.Count) ? ribGroup.Index : miTab.Groups.Count, ribGroup.UniqueName, ribGroup.Caption);
                    if (ribGroup.Visible != null) miGrp.Visible = ribGroup.Visible.Value;
                }
                return miGrp;
            }
            return null;
        }

        /// <summary>
        /// The tooltip is replaced only when one is supplied, so enabling a control keeps whatever
        /// tooltip it already has.
        /// </summary>
        private void AlterControlEnable(string name, bool enable, IRibbonToolTip tooltip)
        {
            var control = GetMapInfoControl(name);
            if (control == null) return;
            if (tooltip != null) control.ToolTip = tooltip;
            control.Enabled = enable;
        }

        /// <summary>
        /// Only when disabling, and only if ControlList is non-empty, a tooltip is built from the
        /// control's descriptor. The descriptor is found by its AddInName-qualified unique name
        /// first, then by the raw name.
        /// </summary>
        public void AlterControlEnable(string name, bool enable)
        {
            MapInfoRibbonToolTip tooltip = null;
            if (enable == false && ControlList.Count > 0)
            {
                var genControl = ControlList.FirstOrDefault(c => c.UniqueName.IsEqual(GetUniqueName(name, AddInName))) ?? ControlList.FirstOrDefault(c => c.UniqueName.IsEqual(name));

                // An unknown name throws only on this disabling path; enabling an unknown name
                // falls through to the private overload, which returns quietly.
                if (genControl == null)
                {
                    throw new Exception("Unknown Control " + name.Highlight());
                }

                // Entries in ControlList that are not Control descriptors get no tooltip, and the
                // existing one stays.
                if (genControl is Control control)
                {
                    tooltip = CreateMIToolTip(control);
                }
            }
            AlterControlEnable(name, enable, tooltip);
        }

        /// <summary>
        /// Only tool buttons carry a cursor, so any other control type, or an unknown name, is
        /// ignored. The lookup passes a null add-in name instead of AddInName.
        /// </summary>
        public void AlterControlCursor(string name, string cursor, string cursorDll)
        {
            var button = GetMIRibbonControl(name, null) as IRibbonToolButtonControl;

            if (button != null)
            {
                button.Cursor = GetCursor(cursor, cursorDll);
            }
        }

        /// <summary>
        /// A null or empty cursor, or a null ControlList, changes nothing. Otherwise
        /// ToleranceCursor is stored and every Control whose Cursor or OriginalCursor matches
        /// ToleranceCursorString has ToleranceCursorString reapplied through GetCursor.
        /// </summary>
        public void UpdateToleranceCursor(string cursor)
        {
            if (string.IsNullOrEmpty(cursor) || ControlList == null)
            {
                return;
            }

            ToleranceCursor = cursor;
            foreach (var control in ControlList.OfType<Control>().Where(c => (!string.IsNullOrEmpty(c.Cursor) && c.Cursor.IsEqual(ToleranceCursorString)) || (!string.IsNullOrEmpty(c.OriginalCursor) && c.OriginalCursor.IsEqual(ToleranceCursorString))))
            {
                AlterControlCursor(control.UniqueName, ToleranceCursorString, control.CursorDll);
            }
        }

        /// <summary>
        /// Falls back to defaultValue when the ribbon has no resources, when the key is absent, or
        /// when the stored value is null or empty. If a key appears twice, the first match is used.
        /// </summary>
        public string GetResourceString(string key, string defaultValue = "")
        {
            if (ApplicationRibbon.Resources == null)
            {
                return defaultValue;
            }

            var resource = ApplicationRibbon.Resources.FirstOrDefault(r => r.Key.IsEqual(key));

            var value = resource?.Value;

            return string.IsNullOrEmpty(value) ? defaultValue : value;
        }

        public void ClearControlList()
        {
            _controlList = null;
        }

        /// <summary>
        /// Only Map, Browser and Layout have counterparts, so every other window type maps to None.
        /// </summary>
        public Control.FrontWindowEnum ConvertFrontWindowType(WindowType windowType)
        {
            switch (windowType)
            {
                case WindowType.Map:
                    return Control.FrontWindowEnum.Map;

                case WindowType.Browser:
                    return Control.FrontWindowEnum.Browser;

                case WindowType.Layout:
                    return Control.FrontWindowEnum.Layout;

                default:
                    return Control.FrontWindowEnum.None;
            }
        }

        /// <summary>
        /// Every failure ends as LicenseInvalidException, whether the License is missing or
        /// CheckLicense or the ApplicationRibbon access throws. The catch replaces the inner
        /// exception, so its details are not passed on.
        /// </summary>
        public void CheckRibbonXmlLicense(string addInName)
        {
            try
            {
                var currentRibbon = ApplicationRibbon;
                if (currentRibbon.License == null)
                {
                    throw new LicenseInvalidException();
                }
                currentRibbon.License.CheckLicense(addInName);
            }
            catch (Exception)
            {
                throw new LicenseInvalidException();
            }
        }

        #endregion Alter Ribbon Functions

        #region MapInfo Event Handler

        /// <summary>
        /// A snapshot of a catalog table's alias and flags taken when the table is recorded. Alias
        /// and IsMappable are set only through FromTable.
        /// </summary>
        private class TableOpenInfo
        {
            public string Alias { get; private set; }

            public bool IsMappable { get; private set; }

            public bool IsReadOnly { get; set; }

            public static TableOpenInfo FromTable(MapInfo.Types.Data.ITable miTable)
            {
                return new TableOpenInfo
                {
                    Alias = miTable.Alias,
                    IsMappable = miTable.IsMappable,
                    IsReadOnly = miTable.IsReadOnly
                };
            }
        }

        /// <summary>
        /// Aliases already in TableOpen are ignored. A new alias is recorded only if the catalog
        /// has the table, and mappable tables are also added to TableOpenInFrontMapper whatever the
        /// current front window is.
        /// </summary>
        public void MapInfoEvent_TableOpened(object sender, TableEventArgs e)
        {
            if (!TableOpen.Any(t => t.Alias.IsEqual(e.TableAlias)))
            {
                var opentabled = MapInfoApplication.Catalog.Tables.FirstOrDefault(t => t.Alias.IsEqual(e.TableAlias));
                if (opentabled != null)
                {
                    TableOpen.Add(TableOpenInfo.FromTable(opentabled));
                    if (opentabled.IsMappable && !TableOpenInFrontMapper.Contains(e.TableAlias))
                    {
                        TableOpenInFrontMapper.Add(e.TableAlias);
                    }
                }

                PrintRequirements();
            }
        }

        /// <summary>
        /// A null argument is ignored. Otherwise the alias is cleared as the editable layer if it
        /// was one and removed from both table lists. EditableLayerInMapper keeps any per-window
        /// entry naming it.
        /// </summary>
        public void MapInfoEvent_TableClosed(object sender, TableEventArgs e)
        {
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

                var tbl = TableOpen.FirstOrDefault(t => t.Alias.IsEqual(e.TableAlias));
                if (tbl != null)
                {
                    TableOpen.Remove(tbl);
                }

                PrintRequirements();
            }
        }

        /// <summary>
        /// A missing or nonexistent workspace path skips the rebuild, so state is rebuilt only
        /// after a workspace file that exists on disk.
        /// </summary>
        public void MapInfoEvent_WorkspacesOpened(object sender, WorkSpaceEventArgs e)
        {
            if (string.IsNullOrEmpty(e.Path) || !File.Exists(e.Path))
            {
                return;
            }

            SetCommandDefaults();
        }

        /// <summary>
        /// After Close All the shared state is rebuilt from whatever the catalog and docking
        /// manager report.
        /// </summary>
        public void MapInfoEvent_CloseAllExecuted(object sender, EventArgs e)
        {
            SetCommandDefaults();
        }

        /// <summary>
        /// With a null argument, e?.RowCount &gt; 0 compares null with 0 and yields false, so
        /// SelectionBaseTable becomes null just as it does for an empty selection.
        /// </summary>
        public void MapInfoEvent_SelectionChanged(object sender, MapInfo.Types.SelectionChangedEventArgs e)
        {
            SelectionBaseTable = e?.RowCount > 0 ? e.BaseTable : null;
            PrintRequirements();
        }

        /// <summary>
        /// Group layers and every event type other than VisibleLayerChanged are ignored. For a
        /// changed layer, the window is queried through EvalMapBasicCommand to decide whether that
        /// layer becomes the editable one.
        /// </summary>
        public void MapInfoEvent_LayerUpdated(object sender, LayerEventArgs e)
        {
            if (e.IsGroupLayer)
            {
                return;
            }

            if (e.EventType == LayerEventTypes.VisibleLayerChanged)
            {
                var WindowId = e.WindowInfo.WindowId;

                // When layerinfo attribute 2 returns "T", the result of attribute 1 is stored as
                // the editable layer for this window and as the global EditableLayer.
                if (MapInfoApplication.EvalMapBasicCommand($"layerinfo({WindowId},{e.LayerNumber},2)") == "T")
                {
                    var name = MapInfoApplication.EvalMapBasicCommand($"layerinfo({WindowId},{e.LayerNumber},1)");

                    // Upserts the entry, so repeated changes in one window replace the stored name
                    // instead of adding another.
                    if (EditableLayerInMapper.ContainsKey(WindowId))
                    {
                        EditableLayerInMapper[WindowId] = name;
                    }
                    else
                    {
                        EditableLayerInMapper.Add(WindowId, name);
                    }

                    EditableLayer = name;
                }
                else
                {
                    // When the layer is not reported as "T", editable state is cleared only if
                    // MapperInfo attribute 10 returns "-1"; any other answer keeps the previous
                    // editable layer.
                    if (MapInfoApplication.EvalMapBasicCommand($"MapperInfo({WindowId}, 10)") == "-1")
                    {
                        EditableLayerInMapper.Remove(WindowId);
                        EditableLayer = null;
                    }
                }

                PrintRequirements();
            }
        }

        /// <summary>
        /// A null window means no front window: the type is cleared and the front mapper table list
        /// is emptied, but EditableLayer and EditableLayerInMapper are left as they were.
        /// </summary>
        public void MapInfoEvent_FrontWindowChanged(object sender, IWindowInfo e)
        {
            if (e != null)
            {
                this.Gis.PrintDebug("FrontWindowChanged Name=" + e.Name, "MapInfoEvent");
                FrontWindowType = e.WindowType;
                FillFrontMapperTables(e);
            }
            else
            {
                FrontWindowType = null;
                TableOpenInFrontMapper.Clear();
            }
            PrintRequirements();
        }

        #endregion MapInfo Event Handler

        #region Button Event Handler

        /// <summary>
        /// A null parameter means there is no function to run, so nothing is raised. Exceptions
        /// from command handlers are written through ErrorHandler instead of propagating into the
        /// ribbon.
        /// </summary>
        private void OnButtonClick(CmdControlInfo controlInfo, object param)
        {
            try
            {
                if (param == null)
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
        /// The click parameter's string form is passed as the tool to ActivateTool. A null
        /// parameter is ignored, and errors go to ErrorHandler.
        /// </summary>
        private void OnSplitButtonClick(CmdControlInfo controlInfo, object param)
        {
            try
            {
                if (param == null)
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
        /// Acts only on the Return key. The Tag must be a List&lt;string&gt; holding the subroutine
        /// name, then a comma-separated argument template in which each "{value}" is replaced by
        /// the box's text.
        /// </summary>
        private void TxtBox_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                var objTextBox = (TextBox)sender;
                if (e.Key == Key.Return)
                {
                    string[] values;
                    var tagList = (List<string>)objTextBox.Tag;
                    var name = tagList[0];
                    // For example, Tag ["Run", "a,{value}"] with text "x" calls Run("a", "x"). A
                    // null template calls the subroutine with no arguments. A Tag of another shape
                    // throws and is written to the console.
                    var valueString = tagList[1];
                    var parameter = new List<string>();
                    if (valueString != null)
                    {
                        values = valueString.Split(new char[] { ',' });
                        foreach (var value in values)
                        {
                            parameter.Add(value.IsEqual("{value}") ? objTextBox.Text : value);
                        }
                    }
                    MapBasicApplication.CallMapBasicSubroutine(name, parameter.ToArray());
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }

        /// <summary>
        /// The Tag holds the text box name, the subroutine name and the argument template. Each
        /// "{value}" is read from the text box found by name in WindowsControlList.
        /// </summary>
        private void TextBoxButton_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                var tagButtonList = (List<string>)((Button)sender).Tag;
                var txtBoxName = tagButtonList[0];
                var subRoutineName = tagButtonList[1];
                var valueString = tagButtonList[2];
                var parameter = new List<string>();
                if (valueString != null)
                {
                    var values = valueString.Split(new char[] { ',' });
                    foreach (var value in values)
                    {
                        if (value.IsEqual("{value}"))
                        {
                            // If no control with that name exists, the placeholder is dropped
                            // instead of replaced, so later arguments move one position left.
                            var ctrl = WindowsControlList.FirstOrDefault(c => c.Name.IsEqual(txtBoxName));
                            if (ctrl != null)
                            {
                                var txtBox = (TextBox)ctrl;
                                parameter.Add(txtBox.Text);
                            }
                        }
                        else
                        {
                            parameter.Add(value);
                        }
                    }
                }
                MapBasicApplication.CallMapBasicSubroutine(subRoutineName, parameter.ToArray());
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }

        /// <summary>
        /// Same scheme as TextBoxButton_Click, but "{value}" takes the combo box's SelectedValue.
        /// With nothing selected, ToString throws, the catch writes it to the console, and the
        /// subroutine is not called.
        /// </summary>
        private void ComboBoxButton_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                var tagButtonList = (List<string>)((Button)sender).Tag;
                var cmbBoxName = tagButtonList[0];
                var subRoutineName = tagButtonList[1];
                var valueString = tagButtonList[2];
                var parameter = new List<string>();
                if (valueString != null)
                {
                    var values = valueString.Split(new char[] { ',' });
                    foreach (var value in values)
                    {
                        if (value.IsEqual("{value}"))
                        {
                            var ctrl = WindowsControlList.FirstOrDefault(c => c.Name.IsEqual(cmbBoxName));
                            if (ctrl != null)
                            {
                                var cmbBox = (ComboBox)ctrl;
                                parameter.Add(cmbBox.SelectedValue.ToString());
                            }
                        }
                        else
                        {
                            parameter.Add(value);
                        }
                    }
                }
                MapBasicApplication.CallMapBasicSubroutine(subRoutineName, parameter.ToArray());
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }

        /// <summary>
        /// The Tag holds the subroutine name and the argument template, and the subroutine runs on
        /// every selection change. Here a missing selection becomes a null argument through the
        /// null-conditional instead of throwing.
        /// </summary>
        private void ComboBox_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs selectionChangedEventArgs)
        {
            try
            {
                var objComboBox = (ComboBox)sender;
                var tagList = (List<string>)objComboBox.Tag;
                string[] values;
                var name = tagList[0];
                var valueString = tagList[1];
                var parameter = new List<string>();
                if (valueString != null)
                {
                    values = valueString.Split(new char[] { ',' });
                    foreach (var value in values)
                    {
                        parameter.Add(value.IsEqual("{value}") ? objComboBox.SelectedValue?.ToString() : value);
                    }
                }
                MapBasicApplication.CallMapBasicSubroutine(name, parameter.ToArray());
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
            }
        }

        #endregion Button Event Handler

        #region General Routines

        public class ExcludeControl
        {
            public string ControlName { get; set; }

            public string ParentControlName { get; set; }

            public string Application { get; set; }
        }

        #endregion General Routines

        #region Command Defaults

        private void PrintRequirements()
        {
        }

        /// <summary>
        /// Only a map window that is neither embedded nor reparented is scanned. Any other window
        /// clears every per-window editable entry and EditableLayer.
        /// </summary>
        private void FillFrontMapperTables(IWindowInfo e)
        {
            if (e != null && !e.IsEmbedded && !e.IsReparented && FrontWindowType == WindowType.Map)
            {
                EditableLayer = null;
                var WindowId = e.WindowId;
                // The layer count comes from mapperinfo attribute 9, and the loop runs from 0 up
                // to and including that count. For example, a count of 3 queries layers 0, 1, 2
                // and 3.
                var frontMapper = MapInfoApplication.EvalMapBasicCommand($"mapperinfo({WindowId},9)");
                // If the count does not parse, no layers are read, but EditableLayer has already
                // been reset to null above.
                if (short.TryParse(frontMapper, out short LayerCount))
                {
                    for (int i = 0; i <= LayerCount; i++)
                    {
                        frontMapper = MapInfoApplication.EvalMapBasicCommand(string.Format("layerinfo({0},{1},1)", WindowId, i));
                        // TableOpenInFrontMapper is not cleared here, so names from earlier
                        // mappers stay in the list; this step only avoids adding a name twice.
                        if (!TableOpenInFrontMapper.Contains(frontMapper))
                        {
                            TableOpenInFrontMapper.Add(frontMapper);
                        }
                        if (MapInfoApplication.EvalMapBasicCommand(string.Format("layerinfo({0},{1},2)", WindowId, i)) == "T")
                        {
                            if (EditableLayerInMapper.ContainsKey(WindowId))
                            {
                                EditableLayerInMapper[WindowId] = frontMapper;
                            }
                            else
                            {
                                EditableLayerInMapper.Add(WindowId, frontMapper);
                            }
                            // Each editable layer found overwrites the previous one, so the last
                            // one in loop order ends up as EditableLayer and as this window's
                            // entry.
                            EditableLayer = frontMapper;
                        }
                    }
                }
            }
            else
            {
                EditableLayerInMapper.Clear();
                EditableLayer = null;
            }
        }

        /// <summary>
        /// Sets SelectionBaseTable only when there is a non-empty selection with a base table;
        /// otherwise it leaves the current value, unlike SetCommandDefaults, which resets it first.
        /// </summary>
        private void PrepareCommandDefaults()
        {
            if (MapInfoApplication.Catalog.SelectionCount() > 0)
            {
                var selBaseTable = MapInfoApplication.Catalog.SelectionBaseTable();
                if (selBaseTable != null)
                {
                    SelectionBaseTable = selBaseTable.Alias;
                }
            }

            PrintRequirements();
        }

        /// <summary>
        /// Rebuilds all shared state from scratch. The steps run in order: the open-table snapshot,
        /// the selection base table, the front window and its layers, and finally every mappable
        /// open table added to TableOpenInFrontMapper. The front mapper list therefore ends up
        /// holding both the front map's layers and all mappable tables.
        /// </summary>
        public void SetCommandDefaults()
        {
            TableOpen.Clear();
            if (MapInfoApplication.Catalog.Tables.Count > 0)
            {
                TableOpen.AddRange(MapInfoApplication.Catalog.Tables.Select(TableOpenInfo.FromTable));
            }

            // Reset first, so the type stays null when the docking manager reports no front
            // document window.
            FrontWindowType = null;

            // Cleared first, so an empty selection, or one without a base table, leaves no stale
            // alias behind.
            SelectionBaseTable = null;
            if (MapInfoApplication.Catalog.SelectionCount() > 0)
            {
                var selBaseTable = MapInfoApplication.Catalog.SelectionBaseTable();
                if (selBaseTable != null)
                {
                    SelectionBaseTable = selBaseTable.Alias;
                }

            }

            var frontWindow = MapInfoApplication.DockingManager.FrontDocumentWindow;
            if (frontWindow != null)
            {
                FrontWindowType = frontWindow.WindowType;
                FillFrontMapperTables(frontWindow);
            }

            // The Contains check keeps aliases that FillFrontMapperTables already added from being
            // listed twice.
            foreach (var tbl in TableOpen)
            {
                var intable = MapInfoApplication.Catalog.Tables.FirstOrDefault(t => t.Alias.IsEqual(tbl.Alias));
                if (intable != null && intable.IsMappable && !TableOpenInFrontMapper.Contains(tbl.Alias))
                {
                    TableOpenInFrontMapper.Add(tbl.Alias);
                }
            }
            PrintRequirements();
        }

        #endregion Command Defaults
    }
}
