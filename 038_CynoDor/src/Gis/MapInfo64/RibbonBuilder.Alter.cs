using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Xml.Linq;
using CynoDor.Gis.MapInfo64.Error;
using CynoDor.Gis.MapInfo64.Serializer;
using CynoDor.Gis.MapInfo64.TextResources;
using MapInfo.Types;
using Menu = System.Windows.Controls.Menu;
using OpenFileDialog = System.Windows.Forms.OpenFileDialog;
using ToolBarTray = System.Windows.Controls.ToolBarTray;

namespace CynoDor.Gis.MapInfo64
{
    /// <summary>
    /// Builds the MapInfo Ribbon from a specific XML Format
    /// </summary>
    public partial class RibbonBuilder
	{
		/// <summary>
		/// Removes a MapInfo Ribbon Tab.
		/// Safty - First ChecksIf the ribbon Control is NOT from this AddIn = MapInfo Ribbon Control
		/// </summary>
		/// <param name="tab">Tab from XML</param>
		public void RemoveRibbonTab(Tab tab)
		{
			try
			{
				if (tab == null)
					return;
				var miTab = GetMIRibbonTab(tab.UniqueName);
				if (miTab == null)
					return;
				// A tab owned by this add-in is removed whole. A MapInfo tab is kept, and only the
				// groups listed in the XML are processed inside it.
				if (tab.Application.IsEqual(AddInName))
				{
					MapInfoApplication.Ribbon.Tabs.Remove(miTab);
				}
				else
				{
					foreach (Group controlGroup in tab.Groups)
						RemoveRibbonGroup(controlGroup, miTab.Groups);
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
        /// Removes a MapInfo Ribbon Group.
        /// Safty - First ChecksIf the ribbon Control is NOT from this AddIn = MapInfo Ribbon Control
        /// </summary>
        /// <param name="name">Name or caption of the group</param>
        /// <param name="tabName">Name of the tab</param>
        /// <param name="application">Application of the group</param>
        public void RemoveRibbonGroup(string name, string tabName, string application)
        {
            var app = application;
            try
            {
                var miTab = GetMIRibbonTab(tabName, app);
                if (miTab == null)
                    return;
                // einmal alle Gruppen durchgehen und schauen ob GruppenName = Control Name, falls nicht Caption überprüfern
                var miGroup = miTab.Groups.FirstOrDefault(t => t.Name.IsEqual(name));
                if (miGroup == null)
                    miGroup = miTab.Groups.FirstOrDefault(t => t.Caption.IsEqual(name));
                if (miGroup != null)
                {
                    // The group is removed from the MapInfo ribbon first and then from the XML
                    // model, so the two stay in step. When the XML tab is not found, only the
                    // ribbon is changed.
                    miTab.Groups.Remove(miGroup);
                    var aMxml = (IMiXml)ApplicationRibbon.GetControl(tabName);
                    if (aMxml == null)
                        return;
                    aMxml.RemoveChild(name, app);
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
		/// Removes a MapInfo Ribbon Group.
		/// Safty - First ChecksIf the ribbon Control is NOT from this AddIn = MapInfo Ribbon Control
		/// </summary>
		/// <param name="group">Group from XML</param>
		/// <param name="miControlGrpColl">MapInfoRibbonControlGroupCollection</param>
		public void RemoveRibbonGroup(Group group, IRibbonControlGroupCollection miControlGrpColl)
		{
			try
			{
				var miGroup = miControlGrpColl.FirstOrDefault(t => t.UniqueName.IsEqual(group.UniqueName));
				if (miGroup == null)
					return;
				// The same ownership rule applies to groups: a group of this add-in is removed,
				// while a foreign group only has its listed controls processed.
				if (group.Application.IsEqual(AddInName))
				{
					miControlGrpColl.Remove(miGroup);
				}
				else
				{
					foreach (Control control in group.Controls)
						RemoveRibbonControl(control, miGroup.Controls);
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
		/// Removes a MapInfo Ribbon Control. It works recursively on inner controls.
		/// Safty - First ChecksIf the ribbon Control is NOT from this AddIn = MapInfo Ribbon Control
		/// </summary>
		/// <param name="control"></param>
		/// <param name="controls"></param>
		public void RemoveRibbonControl(Control control, IMapInfoControlCollection controls)
		{
			try
			{
				// if controlname is empty, it is const:set to string.empty, and not null
				if (control.Name == null)
					control.Name = string.Empty;
				var miControl = controls.FirstOrDefault(t => t.Name.IsEqual(control.UniqueName));
				if (miControl == null)
					return;
                // recursiv call for inner controls
				if (control.Controls != null)
				{
					foreach (Control child in control.Controls)
					{
						var mi = miControl as IControlGroup;
						if (mi != null)
							RemoveRibbonControl(child, mi.Controls);
					}
				}
				// Controls owned by this add-in are removed. Controls of other applications cannot
				// be removed, so only a hidden XML control is applied to them, and
				// !control.Visible here is always true.
				if (control.Application.IsEqual(AddInName))
				{
					controls.Remove(miControl);
				}
				else if (!control.Visible)
				{
					miControl.Visible = !control.Visible;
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
		/// Removes a Control by name, it works recursively
		/// Safty - First ChecksIf the ribbon Control is NOT from this AddIn = MapInfo Ribbon Control
		/// </summary>
		/// <param name="name">Name of the Control to remove (Recursive will be done on all)</param>
		/// <param name="app"></param>
		/// <param name="parentName"></param>
		/// <param name="controls"></param>
		public void RemoveRibbonControl(string name, string app , string parentName, IMapInfoControlCollection controls)
		{
			try
			{
				if (controls == null)
					return;
				var miControl = controls.FirstOrDefault(t => t.Name.IsEqual(name));
				// The Name match is tried before the UniqueName match.
				if (miControl == null)//Sonst wird ggf vorher etwas gelöscht worauf das dann noch die restlichen controls zugewiesen sind
					miControl = controls.FirstOrDefault(t => t.UniqueName.IsEqual(name));
				if (miControl != null)
				{
					var aMxml = (IMiXml)ApplicationRibbon.GetControl(parentName);
					if (aMxml != null)
						aMxml.RemoveChild(name, app);
					controls.Remove(miControl);
				}
				else
				{
					// None Visible and Not removeable controls can not be reloaded. 
					// Just get all controlGroups and remove its controls recursiv
					foreach (IMapInfoControl control in controls)
					{
						if (control as IControlGroup == null)
							continue;
						try
						{
							var groupControls = GetMIRibbonControlGroup(control.Name, app);
							RemoveRibbonControl(name, app, parentName, groupControls);
						}
						catch (Exception ex)
						{
							ErrorHandler.Write(ex);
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
				throw new RibbonControlException(app, name, ex);
			}
		}
		public void ResetRibbon(Control.FrontWindowEnum windowtype)
		{
		}
		/// <summary>
		/// A special function to alter the Calling function of Ribbon Elements, just like a Macro, Html Link or whatever
		/// MapInfo Doc Ribbon description part
		/// </summary>
		/// <param name="controlName">Name of the RibbonTabControl</param>
		/// <param name="calling">New Calling value (QueryId, or HTML-Link or Macro)</param>
		public void AlterControlCalling(string controlName, string calling)
		{
			if (string.IsNullOrEmpty(calling))
				return;
			var miControl = GetMapInfoControl(controlName);
			var miCmdControl = miControl as ICommandControl;
			if (miControl == null || miCmdControl == null)
				return;
			int tempId;
			// A numeric calling value is taken as a MapInfo command id. Any other text becomes a
			// delegate command, which receives the same text as its parameter, for example a macro
			// or a link.
			if (int.TryParse(calling, out tempId))
			{
				miCmdControl.CommandId = tempId;
			}
			else
			{
				miCmdControl.Command = new DelegateCommand(new CmdControlInfo{Name = controlName}, OnButtonClick, calling).ViewToContractAdapter();
				miCmdControl.CommandParameter = calling;
			}
		}
        /// <summary>
        /// Alters the Control Visibility by a XML Control
        /// </summary>
        /// <param name="controlName"></param>
        /// <param name="flag"></param>
        public void AlterControlVisible(string controlName, Control.BoolEnum? flag)
        {
            var miControl = GetMapInfoControl(controlName);
            if (miControl == null || !flag.HasValue) { return; }

            switch (flag.Value)
            {
                case Control.BoolEnum.False:
                    miControl.Visible = false;
                    break;
                case Control.BoolEnum.True:
                    miControl.Visible = true;
                    break;
            }
        }
        /// <summary>
        /// Alters the Boolean value of the Control (Can only be Toggle Button) by a XML Control
        /// </summary>
        /// <param name="controlName"></param>
        /// <param name="flag"></param>
        public void AlterControlSelect(string controlName, Control.BoolEnum? flag)
        {
            var miControl = GetMapInfoControl(controlName);
            if (miControl == null || !flag.HasValue) { return; }
            var tempButton = miControl as IRibbonButtonControl;
            // Only toggle buttons carry a selected state. Any other button is left unchanged.
            if (tempButton == null || !tempButton.IsToggle) { return; }
            switch (flag.Value)
            {
                case Control.BoolEnum.False:
                    tempButton.IsSelected = false;
                    break;
                case Control.BoolEnum.True:
                    tempButton.IsSelected = true;
                    break;
            }
        }
		/// <summary>
		/// Alters the Control Enable or Disable by a XML Control
		/// </summary>
		/// <param name="name"></param>
		/// <param name="enable"></param>
		public void AlterControlEnable(string name, Control.BoolEnum? enable)
		{
			if (!enable.HasValue)
				return;
			switch (enable.Value)
			{
				case Control.BoolEnum.False:
					AlterControlEnable(name, false);
					break;
				case Control.BoolEnum.True:
					AlterControlEnable(name, true);
					break;
			}
		}

        /// <summary>
        /// Get the Mapinfo control by the Control Name
        /// </summary>
        /// <param name="controlName"></param>
        /// <returns></returns>
        public IMapInfoControl GetMapInfoControl(string controlName)
        {
            return GetMIRibbonControl(controlName, AddInName);
        }

        /// <summary>
        /// Alters Control by XML Control
        /// </summary>
        /// <param name="control"></param>
        public void AlterControl(Control control)
        {
            var miCtrl = GetMapInfoControl(control.Name);
            if (miCtrl != null && !miCtrl.Caption.IsEqual(control.Caption))
                miCtrl.Caption = control.Caption;
        }

		/// <summary>
		/// Try to get the Ribbon Group of a given RibbonTab
		/// </summary>
		/// <param name="ribGroup">Group_XML</param>
		/// <param name="ribTab">Tab (MapInfoControl)</param>
		/// <returns></returns>
		public IRibbonControlGroup GetRibbonGroup(Group ribGroup, IRibbonTab ribTab)
		{
			if (ribTab.IsNull())
				return null;
			var miTab = GetMIRibbonTab(ribTab.Name);
			if (!miTab.IsNotNull())
				return null;
			var ctrlGrp = miTab.Groups.FirstOrDefault(t => t.Name.IsEqual(ribGroup.UniqueName));
			if (ctrlGrp == null)
				ctrlGrp = miTab.Groups.FirstOrDefault(t => t.Caption.IsEqual(ribGroup.UniqueName));
			// When no group matches by name or caption, a new one is created at the XML index,
			// with the XML visibility.
			if (ctrlGrp.IsNull())
			{
				var grpc = miTab.Groups;
				// An index past the end is clamped to the count, so the group is appended. For
				// example, Index 9 with 4 groups inserts at 4.
				var index = ribGroup.Index >= miTab.Groups.Count ? miTab.Groups.Count : ribGroup.Index;
				ctrlGrp = grpc.Insert(index, ribGroup.UniqueName, ribGroup.Caption);
				ctrlGrp.Visible = ribGroup.Visible;
			}

			return ctrlGrp;
		}
		/// <summary>
		/// Alters the Control Enable or Disable by MapInfo Control (not from XML)
		/// </summary>
		/// <param name="name"></param>
		/// <param name="enable"></param>
		private void AlterControlEnable(string name, bool enable, MapInfoRibbonToolTip tooltip)
		{
			var control = GetMapInfoControl(name);
			if (control.IsNotNull())
			{
				if (tooltip.IsNotNull())
					control.ToolTip = tooltip;
				control.Enabled = enable;
			}
		}
		/// <summary>
		/// Alters the Control Enable or Disable by MapInfo Control (not from XML)
		/// </summary>
		/// <param name="name"></param>
		/// <param name="enable"></param>
		public void AlterControlEnable(string name, bool enable)
		{
			MapInfoRibbonToolTip tooltip = null;
			// A tooltip is built only when disabling. A control that is being disabled must be in
			// ControlList, or an exception is thrown. Enabling passes a null tooltip, and the
			// existing tooltip is left in place.
			if (!enable && ControlList.Count > 0)
			{
				var control = ControlList.FirstOrDefault(t => t.UniqueName.IsEqual(name));
				if (control == null)
					control = ControlList.FirstOrDefault(t => t.Name.IsEqual(name));
				if (control.IsNull())
					throw new Exception("Unknown Control " + name.Highlight());
				tooltip = CreateMIToolTip(control);
			}

			AlterControlEnable(name, enable, tooltip);
		}
		/// <summary>
		/// Alter the requirements of a Ribbon Control (use to Alter and recheck the enable state)
		/// </summary>
		/// <param name="parameters">Parameter XML</param>
		public void AlterControlEnableByRequirements(AlterControlXml parameters)  
		{ 
			// finde Control, kann in der aktuellen version nur in einer RibbonList sein (Ribbon -> Tabs -> Controlgroup)
			var control = ControlList.FirstOrDefault(t => t.UniqueName.IsEqual(parameters.UniqueName));
			if (control == null)
				control = ControlList.FirstOrDefault(t => t.Name.IsEqual(parameters.Name));
			if (control == null)
				throw new Exception(string.Format(ResourcesSDK.RequirementsNotAllowedError, parameters.Name));
			//Alle anderen Elemente
			control.RequiresSelection = parameters.RequiresSelection;

			// The XML states "writable" while the control stores "read-only", so True and False
			// are swapped here. None and any other value become None.
			switch (parameters.RequiresWritable)
			{
				case Control.BoolEnum.False:
					control.RequiresReadOnly = Control.BoolEnum.True;
					break;
				case Control.BoolEnum.True:
					control.RequiresReadOnly = Control.BoolEnum.False;
					break;
				default:
					control.RequiresReadOnly = Control.BoolEnum.None;
					break;
			}

			control.RequiresEditable = parameters.RequiresEditableLayer;
			control.RequiresMappable = parameters.RequiresMappable;
			control.RequiresTable = parameters.RequiresTable;
			control.RequiresFrontWindow = parameters.RequiresFrontWindow;

			var miControl = GetMapInfoControl(parameters.UniqueName);
			if (miControl == null)
				return;

			// A front window id of 0 or less means there is no front window. An editable layer is
			// read only when the front window is a map; otherwise an empty string is passed, which
			// makes RequiresEditable True fail.
			var layerCompName = Gis.FrontWindowId > 0
				? ConvertFrontWindowType(Gis.FrontWindowType)
				: Control.FrontWindowEnum.None;

			var frontWindowType = (Control.FrontWindowEnum)layerCompName;

			var editLayer = frontWindowType == Control.FrontWindowEnum.Map
				? Gis.Map().EditableLayer
				: string.Empty;

			AlterControlEnableByRequirements(control,
					Gis.Selection.BaseTable, frontWindowType, editLayer, Gis.GetTablesOfFrontWindow());
		}
		/// <summary>
		/// Alter the requirements of a Ribbon Control (use to Alter and recheck the enable state)
		/// This method will call trigger the alter of the enable state
		/// </summary>
		/// <param name="control">Control to Alter</param>
		/// <param name="layerComparativeName"></param>
		private void AlterControlEnableByRequirements(Control control, string layerComparativeName, 
			Control.FrontWindowEnum frontWindowType, string editableLayer, List<TableInfo> frontwindowTables)
		{
			var requiredFrontWindow = true;
			var requiredEditable = true;
			var requiredMappable = true;
			var requiredReadonly = true;
			var requiredSelection = true;
            var requiredOpenTable = true;
			var requiredExistsTableInFrontwindow = true;
			if (control.RequiresFrontWindow != Control.FrontWindowEnum.None)
				requiredFrontWindow = control.RequiresFrontWindow == frontWindowType;

			if (!string.IsNullOrEmpty(control.RequiresTable))
			{
				// Check for "*"
				if (control.RequiresTable.IsEqual("*"))
				{
					requiredOpenTable = Gis.NumTables > 0;

					if (control.RequiresSelection != Control.BoolEnum.None)
						requiredSelection = (HasSelection && control.RequiresSelection == Control.BoolEnum.True) ||
										(!HasSelection && control.RequiresSelection == Control.BoolEnum.False);

					FullFillEditableMappableAndReadOnly(control, editableLayer, string.Empty, null, layerComparativeName, frontwindowTables,
						ref requiredEditable, ref requiredMappable, ref requiredReadonly, ref requiredExistsTableInFrontwindow);
				}
				else
				{
					var table = Gis.Table(control.RequiresTable);
                    requiredOpenTable = table != null && table.Open;

					// For a named table, RequiresSelection True holds only when the selection's
					// base table is that same table.
					if (control.RequiresSelection != Control.BoolEnum.None)
						requiredSelection = (HasSelection && control.RequiresSelection == Control.BoolEnum.True && control.RequiresTable.IsEqual(SelectionBaseTable)) ||
										(!HasSelection && control.RequiresSelection == Control.BoolEnum.False);

					FullFillEditableMappableAndReadOnly(control, editableLayer, control.RequiresTable, table, layerComparativeName, frontwindowTables,
						ref requiredEditable, ref requiredMappable, ref requiredReadonly, ref requiredExistsTableInFrontwindow);
				}
			}
			else
			{
				// If a Selection is requiered (true or false) check for basetable
				if (control.RequiresSelection != Control.BoolEnum.None)
				{
					// if no selection has been made, RequiresSelection Equals False or the Selections BaseTable is the same as is 
					requiredSelection = (HasSelection && control.RequiresSelection == Control.BoolEnum.True) ||
										(!HasSelection && control.RequiresSelection == Control.BoolEnum.False);
                    TableInfo table = null;
                    // The base table is looked up only when the selection state matches what the
                    // control requires and a base table name exists. In every other case null is
                    // passed, so the mappable and read-only checks are skipped.
                    if (HasSelection == (control.RequiresSelection == Control.BoolEnum.True) && SelectionBaseTable.IsNotEmpty())
                    {
                        table = Gis.Table(SelectionBaseTable);
                    }
                    
					FullFillEditableMappableAndReadOnly(control, editableLayer, SelectionBaseTable, table, layerComparativeName, frontwindowTables,
											ref requiredEditable, ref requiredMappable, ref requiredReadonly, ref requiredExistsTableInFrontwindow);
				}
				else
				{
                    

					FullFillEditableMappableAndReadOnly(control, editableLayer, string.Empty, null, layerComparativeName, frontwindowTables,
										ref requiredEditable, ref requiredMappable, ref requiredReadonly, ref requiredExistsTableInFrontwindow);
                
				}
			}

            
			var result = requiredSelection && requiredMappable && requiredEditable && requiredReadonly && requiredOpenTable &&
						 requiredFrontWindow && requiredExistsTableInFrontwindow;

			MapInfoRibbonToolTip miToolTip = null;
			if (!result)
				miToolTip = CreateMIToolTip(control);
			
			AlterControlEnable(control.Name, result, miToolTip);
		}


		/// <summary>
		/// Computes the editable, mappable, read-only and table-in-front-window checks for one
		/// control and writes them through the ref flags. A flag the control does not require is
		/// left unchanged, so the caller's default of true stands. The mappable and read-only
		/// checks run only when both a table object and its name are given; otherwise they stay
		/// true.
		/// </summary>
		private void FullFillEditableMappableAndReadOnly(Control control, string editableLayer, string baseOrRequiredTableName, TableInfo baseOrRequiredTable, 
			string layerComparativeName, List<TableInfo> frontwindowTables, 
			ref bool fullfillRequiresEditable, ref bool fullfillRequiresMappable, ref bool fullfillRequiresReadonly, ref bool fullfillTableInFrontWindow)
		{

			if (control.RequiresEditable != Control.BoolEnum.None)
			{
				if (control.RequiresEditable == Control.BoolEnum.True)
				{
					// When the control is tied to a selection or a named table and there is a
					// comparison name, the editable layer must match either the selection base
					// table or that name. Without that link any editable layer is enough.
					if ((control.RequiresSelection == Control.BoolEnum.True || !string.IsNullOrEmpty(control.RequiresTable)) &&
						layerComparativeName.IsNotEmpty())
							fullfillRequiresEditable = !string.IsNullOrEmpty(editableLayer) &&
												   (editableLayer.IsEqual(Gis.Selection.BaseTable) ||
												   editableLayer.IsEqual(layerComparativeName));
                    else
					    fullfillRequiresEditable = !string.IsNullOrEmpty(editableLayer);
				}
				else
					fullfillRequiresEditable = string.IsNullOrEmpty(editableLayer) && control.RequiresEditable == Control.BoolEnum.False;
			}

			if (control.RequiresMappable != Control.BoolEnum.None && baseOrRequiredTable != null && baseOrRequiredTableName.IsNotEmpty())
				fullfillRequiresMappable = baseOrRequiredTable.Open && baseOrRequiredTable.Mappable == (control.RequiresMappable == Control.BoolEnum.True);


			if (control.RequiresReadOnly != Control.BoolEnum.None && baseOrRequiredTable != null && baseOrRequiredTableName.IsNotEmpty())
				fullfillRequiresReadonly = baseOrRequiredTable.Open && baseOrRequiredTable.Readonly == (control.RequiresReadOnly == Control.BoolEnum.True);

			// The table must be among the front window's tables only when a Map or Browser front
			// window is required. For other front window kinds the flag stays true.
			if (baseOrRequiredTable != null)
			{
				if (control.RequiresFrontWindow == Control.FrontWindowEnum.Browser ||
					control.RequiresFrontWindow == Control.FrontWindowEnum.Map)
					fullfillTableInFrontWindow = frontwindowTables.Where(t => t.Name == baseOrRequiredTable.Name).Any();
			}
		}



		/// <summary>
		/// Alters the cursor of a tool button control
		/// </summary>
		/// <param name="name"></param>
		/// <param name="cursor"></param>
		/// <param name="cursorDll"></param>
		public void AlterControlCursor(string name, string cursor, string cursorDll)
		{
			var mi = GetMIRibbonControl(name, null) as IRibbonToolButtonControl;
			if (mi != null)
			{
				mi.Cursor = GetCursor(cursor, cursorDll);
			}
		}

		private string ToleranceCursor { get; set; } = "309";
		/// <summary>
		/// Sets the tolerance cursor and updates all controls using it
		/// </summary>
		/// <param name="cursor"></param>
		public void UpdateToleranceCursor(string cursor)
		{
			ToleranceCursor = cursor;
			// The loop filters on ToleranceCursorString, not the ToleranceCursor value, and
			// reapplies the cursor to each matching control.
			foreach (var controlWithToleranceCursor in ControlList.Where(t => t.CursorId == ToleranceCursorString))
			{
				AlterControlCursor(controlWithToleranceCursor.UniqueName, ToleranceCursorString, controlWithToleranceCursor.CursorDLL);
			}
		}

		/// <summary>
		/// Gets a Ressource-string...If the key is not found or its value is empty, the default value will be returned
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public string GetResourceString(string key, string defaultValue = "")
		{
			if (Ribbon.Resources == null)
				return defaultValue;
			// A missing key and an empty value both return defaultValue.
			var res = Ribbon.Resources.FirstOrDefault(r => r.Key.IsEqual(key))?.Value;
			if (string.IsNullOrEmpty(res))
				return defaultValue;
			return res;
		}

		public void ClearControlList()
		{
			// The list is cleared by setting the field to null.
			_controlList = null;
		}

        public Control.FrontWindowEnum ConvertFrontWindowType(WindowType windowType)
        {
            switch (windowType)
            {
                case WindowType.Cartographic:
                    return Control.FrontWindowEnum.Map;
                case WindowType.Data:
                    return Control.FrontWindowEnum.Browser;
                case WindowType.Layout:
                    return Control.FrontWindowEnum.Layout;
                default:
                    return Control.FrontWindowEnum.None;
            }
        }

		public void CheckRibbonXmlLicense(string addInName)
		{
			try
			{
				var xml = Ribbon;

				//CHECK IF LICENSE EXISTS
				if (xml.License.IsNull())
					throw new LicenseInvalidException();
				//CHECK CUSTOMER NAME
				xml.License.CheckLicense(addInName);
			}
			catch (Exception)
			{
				throw new LicenseInvalidException();
			}
		}
	}
}
