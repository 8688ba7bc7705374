/*
 * Looks up, updates and exports the MapInfo ribbon controls of an add-in. Lookups walk
 * ApplicationRibbon tabs and groups depth-first, matching each entry's unique name (built from its
 * name and AddInName) against the live control's Name. The Modify* methods push settings from a
 * Serializer.Control onto a live MapInfo control, logging exceptions through ErrorHandler instead
 * of throwing where they are wrapped; the command-bearing variants return the resulting command or
 * tool id. SaveRibbons goes the other way: it snapshots the live ribbon, contextual tabs, every
 * context menu and the map mini toolbar into a Serializer.Ribbon and saves it, using two lazily
 * built resource readers for icon names and tooltips.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using CynoDor.Gis.MapInfo64.Command;
using CynoDor.Gis.MapInfo64.Error;
using CynoDor.Gis.MapInfo64.Extensions;
using MapInfo.Types;
using CommandAdapters = MapInfo.Types.CommandAdapters;
using HorizontalAlignment = System.Windows.HorizontalAlignment;
using Orientation = System.Windows.Controls.Orientation;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
	public partial class RibbonBuilder
	{
		#region Methods

		/// <summary>
		/// Returns true when no matching entry exists in ApplicationRibbon, so unknown controls
		/// count as MapInfo's own; otherwise the entry's IsMapInfoControl flag decides.
		/// </summary>
		public bool IsMapInfoControl(IMapInfoControl mapInfoControl)
		{
			var control = GetControl(mapInfoControl);
			return control == null || control.IsMapInfoControl;
		}

		public bool ContainsControl(IMapInfoControl mapInfoControl)
		{
			return GetControl(mapInfoControl) != null;
		}

		/// <summary>
		/// Searches tabs in order, then their groups; the first match wins and null means no group
		/// in any tab holds the control.
		/// </summary>
		public Contracts.IMiXml GetControl(IMapInfoControl mapInfoControl)
		{
			foreach (var tab in ApplicationRibbon.Tabs)
			{
				foreach (var group in tab.Groups)
				{
					Contracts.IMiXml control = GetControl(group.Children, mapInfoControl);
					if (control != null) return control;
				}
			}

			return null;
		}

		/// <summary>
		/// Depth-first and recursive: a control's own name is checked before its children, null
		/// entries are skipped, and null is returned when neither the list nor any descendant
		/// matches.
		/// </summary>
		private Contracts.IMiXml GetControl(IEnumerable<Contracts.IMiXml> children, IMapInfoControl mapInfoControl)
		{
			if (children == null) return null;
			foreach (var control in children)
			{
				if (control != null)
				{
					if (GetUniqueName(control.Name, AddInName).IsEqual(mapInfoControl.Name))
						return control;
					var children1 = control.Children;
					var result = GetControl(children1, mapInfoControl);
					if (result != null) return result;
				}
			}

			return null;
		}

		/// <summary>
		/// Unlike ModifyImageControl, this overwrites the serializer entry's icon names with fixed
		/// ribbonbutton images before resolving them, so the entry itself is changed. Each step has
		/// its own try so one failure does not skip the rest.
		/// </summary>
		private void ModifyRibbonMenuItemImageControl(IImageControl miCtrl, Serializer.Control control)
		{
			try
			{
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
				// IsLarge is applied only when a value is present and HasIsLarge is also set.
				if (control.IsLarge != null && control.HasIsLarge)
				{
					miCtrl.IsLarge = control.IsLarge ?? false;
				}
			}
			catch (Exception ex)
			{
				ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
			}
		}

		/// <summary>
		/// Each of the four steps is wrapped separately, so a bad icon does not stop IsLarge or
		/// alignment from being applied.
		/// </summary>
		private void ModifyImageControl(IImageControl miCtrl, Serializer.Control control)
		{
			try
			{
				if (control.SmallIconName.IsNotEmpty())
				{
					Uri smallIcon = GetUri(control.SmallIconName, control.IconDll);
					// A null Uri keeps the control's existing icon instead of clearing it.
					if (smallIcon != null) miCtrl.SmallIcon = smallIcon;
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
					Uri largeIcon = GetUri(control.LargeIconName, control.IconDll);
					if (largeIcon != null) miCtrl.LargeIcon = largeIcon;
				}
			}
			catch (Exception ex)
			{
				ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
			}

			try
			{
				// IsLarge is never pushed onto context menu items, gallery controls or gallery
				// items.
				if (control.IsLarge != null && !new[]
					    {
						    Serializer.Control.TypeEnum.ContextMenuItem, Serializer.Control.TypeEnum.GalleryControl,
						    Serializer.Control.TypeEnum.GalleryItem
					    }.Contains(control.Type))
				{
					miCtrl.IsLarge = control.IsLarge ?? false;
				}
			}
			catch (Exception ex)
			{
				ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
			}

			try
			{
				// Only this add-in's own controls that are not large (a null IsLarge counts as not
				// large) are left-aligned.
				if (control.Application.IsEqual(AddInName))
				{
					if (miCtrl is IMapInfoControl miControl)
					{
						if (!(control.IsLarge ?? false))
						{
							miControl.HorizontalAlignment = HorizontalAlignment.Left;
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
		/// Returns the command id so callers can register the control under it.
		/// </summary>
		private int ModifyCheckBox(IRibbonCheckBox miCtrl, Serializer.Control control)
		{
			ModifyCommandControl(miCtrl, control);
			return miCtrl.CommandId;
		}

		private int ModifyButton(IRibbonButtonControl miCtrl, Serializer.Control control, bool isModify = false)
		{
			ModifyCommandControl(miCtrl, control, isModify);
			ModifyImageControl(miCtrl, control);
			// Toggle state is written only when IsToggle is true; false or null leaves the
			// control's current toggle settings untouched.
			if (control.IsToggle ?? false)
			{
				miCtrl.IsToggle = control.IsToggle ?? false;
				miCtrl.IsSelected = control.IsSelected ?? false;
			}

			return miCtrl.CommandId;
		}

		private int ModifyRibbonMenuButton(IRibbonMenuItemControl miCtrl, Serializer.Control control, bool isModify = false)
		{
			ModifyCommandControl(miCtrl, control, isModify);
			ModifyRibbonMenuItemImageControl(miCtrl, control);
			return miCtrl.CommandId;
		}

		/// <summary>
		/// Returns ToolButtonId rather than CommandId, since tool buttons are identified by their
		/// tool id.
		/// </summary>
		private int ModifyToolButton(IRibbonToolButtonControl miCtrl, Serializer.Control control, bool isModify = false)
		{
			ModifyCommandControl(miCtrl, control, isModify);
			ModifyImageControl(miCtrl, control);
			if (control.Cursor.IsNotEmpty()) miCtrl.Cursor = GetCursor(control.Cursor, control.CursorDll);
			// DrawMode is set only when positive and different from the current value.
			if (control.DrawMode > 0)
			{
				if (miCtrl.DrawMode != control.DrawMode)
					miCtrl.DrawMode = control.DrawMode;
			}

			// Modifier keys are only written when the entry specifies a value that differs from
			// the control's.
			if (control.ModifierKeys != null)
			{
				if (!(miCtrl.BModifierKeys == control.ModifierKeys))
					miCtrl.BModifierKeys = control.ModifierKeys ?? true;
			}

			return miCtrl.ToolButtonId;
		}

		/// <summary>
		/// Gives the split button the face and behaviour of one child button by copying that
		/// child's icons, command data, tooltip and help id onto the split entry before applying
		/// it.
		/// </summary>
		private void ModifySplitButton(IRibbonSplitControl miCtrl, Serializer.Control control, bool assignFirstVisibleButton = false)
		{
			// With assignFirstVisibleButton the first visible child is chosen; otherwise simply
			// the first command button.
			var visibleButtonControl = assignFirstVisibleButton
				? GetFirstVisibleCommandButton(miCtrl, control)
				: GetFirstCommandButton(control);
			if (visibleButtonControl != null)
			{
				control.SmallIconName = visibleButtonControl.SmallIconName;
				control.LargeIconName = visibleButtonControl.LargeIconName;
				control.IconDll = visibleButtonControl.IconDll;

				// The child's cursor is copied only when the split entry already names a cursor.
				if (control.Cursor.IsNotEmpty())
				{
					control.Cursor = visibleButtonControl.Cursor;
					control.CursorDll = visibleButtonControl.CursorDll;
				}

				control.DrawMode = visibleButtonControl.DrawMode;
				control.CommandId = visibleButtonControl.CommandId;
				control.Calling = visibleButtonControl.Calling;
				control.CallingParameters = visibleButtonControl.CallingParameters;

				control.ToolTipDescription = visibleButtonControl.ToolTipDescription;
				control.ToolTipDisabledText = visibleButtonControl.ToolTipDisabledText;
				control.ToolTipText = visibleButtonControl.ToolTipText;
				control.HelpId = visibleButtonControl.HelpId;

				// A tool-button child is wired through a DelegateCommand that calls
				// OnSplitButtonClick with the child's UniqueName as parameter; other children
				// reuse ModifyCommandControl with the copied command data.
				if (visibleButtonControl.Type == Serializer.Control.TypeEnum.ToolButton)
				{
					miCtrl.Command = CommandAdapters.ViewToContractAdapter(
						new DelegateCommand(CmdControlInfo.FromControl(control), OnSplitButtonClick,
							visibleButtonControl.UniqueName));
					miCtrl.CommandParameter = visibleButtonControl.UniqueName;
				}
				else
				{
					ModifyCommandControl(miCtrl, control);
				}
			}

			// These steps run even when no child button was found, using the split entry's own
			// values.
			if (control.HelpId > 0) miCtrl.ContextHelpIdentifier = control.HelpId;
			miCtrl.HorizontalAlignment = HorizontalAlignment.Left;
			ModifyImageControl(miCtrl, control);
			miCtrl.ToolTip = CreateMIToolTip(control);
		}

		private int ModifyGalleryItem(IRibbonGalleryItem miCtrl, Serializer.Control control)
		{
			ModifyCommandControl(miCtrl, control);
			ModifyImageControl(miCtrl, control);
			return miCtrl.CommandId;
		}

		private void ModifyGalleryControl(IRibbonGalleryControl miCtrl, Serializer.Control control)
		{
			// Applies fixed gallery sizes; the filter is named "Alle".
			miCtrl?.AddFilter("Alle");
			miCtrl.Inline = control.Inline ?? false;
			miCtrl.IsMenuIconBarEnabled = true;
			miCtrl.IsManipulationEnabled = true;
			miCtrl.ExpandWidth = 330;
			// Computed from ItemHeight as it stands before it is set to 45 below; with an item
			// height of 45 this gives 45*2+180 = 270.
			miCtrl.ExpandHeight = miCtrl.ItemHeight * 2 + 180;
			miCtrl.ItemWidth = 159;
			miCtrl.ItemHeight = 45;
			miCtrl.Width = 87;
			miCtrl.Height = 75;

			ModifyImageControl(miCtrl, control);
		}

		private void ModifyContextMenuItem(IContextMenuMenuItem miCtrl, Serializer.Control control, bool isModify = false)
		{
			ModifyCommandControl(miCtrl, control, isModify);
			ModifyImageControl(miCtrl, control);
		}


		/// <summary>
		/// Makes the named ribbon control MapInfo's current custom tool; does nothing for an empty
		/// name, an unknown or disabled control, or a ControlId that is not positive.
		/// </summary>
		private void ActivateTool(string controlName)
		{
			if (string.IsNullOrEmpty(controlName)) return;
			var miControl = GetMIRibbonControl(controlName);
			if (miControl == null || !miControl.Enabled) return;
			var controlId = miControl.ControlId;
			if (controlId > 0) MapInfoApplication.SetCurrentCustomTool(controlId);
		}

		private void ModifyDropDownButton(IRibbonDropDownControl miCtrl, Serializer.Control control)
		{
			ModifyImageControl(miCtrl, control);
		}

		/// <summary>
		/// Wraps the entry's children into a container from GetDropDownMenuGroupContainer only when
		/// there are children and none is already a DropDownMenuGroup, so repeated calls do not
		/// wrap twice.
		/// </summary>
		private void ModifyDropDownMenuGroup(IRibbonDropDownControl miCtrl, Serializer.Control control)
		{
			if (control.Controls.FirstOrDefault(c => c.Type == Serializer.Control.TypeEnum.DropDownMenuGroup) == null &&
			    control.Controls.Count > 0)
				control.Controls = GetDropDownMenuGroupContainer(control);
		}

		private void ModifyStackPanel(IStackPanel miCtrl, Serializer.Control control)
		{
			miCtrl.Orientation = control.Orientation.ToWindowsControlsOrientation();
		}

		/// <summary>
		/// Applies only when the entry asks to modify an existing control; all steps share one try,
		/// so an exception skips the remaining ones.
		/// </summary>
		private void ModifyControl(IMapInfoControl miCtrl, Serializer.Control control)
		{
			if (!control.ModifyExistingControl) return;
			try
			{
				// Separators and empty captions never overwrite the caption.
				if (control.Type != Serializer.Control.TypeEnum.ContextMenuSeparator && control.Caption.IsNotEmpty())
				{
					if (miCtrl.Caption != control.Caption) miCtrl.Caption = control.Caption;
				}

				if (miCtrl.Visible != control.Visible)
				{
					// A null Visible on the entry makes the control visible.
					miCtrl.Visible = control.Visible ?? true;
				}

				if (miCtrl is IImageControl imctrl)
				{
					ModifyImageControl(imctrl, control);
				}

				if (miCtrl is IRibbonSplitControl splitControl)
				{
					var firstControl = control.Controls.FirstOrDefault();
					// The split button takes the face of its first visible child only when its
					// first child is a DropDownMenuGroup explicitly hidden (Visible == false; null
					// does not qualify).
					if (firstControl?.Type == Serializer.Control.TypeEnum.DropDownMenuGroup && firstControl.Visible == false)
					{
						ModifySplitButton(splitControl, control, true);
					}
				}
			}
			catch (Exception ex)
			{
				ErrorHandler.Write(new RibbonControlException(AddInName, control, ex));
			}
		}

		/// <summary>
		/// maxIndex true appends at the end; otherwise the index is clamped to the count. Example:
		/// index 7 with 3 controls gives 3, index 1 gives 1. Null and false behave alike.
		/// </summary>
		private int GetIndex(int controlIndex, int controlsCount, bool? maxIndex)
		{
			return maxIndex == true ? controlsCount : Math.Min(controlIndex, controlsCount);
		}

		public void SaveRibbons(string path, string resourceDefaultNameSpace = null)
		{
			#region Ribbons

			var ribbon = new Serializer.Ribbon
			{
				BackStageOptionTab = new Serializer.BackStageOptionTab
				{
					Controls = new List<Serializer.Control>()
				},
				Tabs = new List<Serializer.Tab>()
			};
			// Tab and group indices are their positions in the live ribbon.
			for (var ti = 0; ti < MapInfoApplication.Ribbon.Tabs.Count; ti++)
			{
				var miTab = MapInfoApplication.Ribbon.Tabs[ti];
				var tab = new Serializer.Tab()
				{
					Index = ti,
					Name = miTab.Name,
					Caption = miTab.Caption,
					KeyTip = miTab.KeyTip,
					Application = AppNameMapInfo,
					Groups = new List<Serializer.Group>()
				};

				for (var gi = 0; gi < miTab.Groups.Count; gi++)
				{
					var miGroup = miTab.Groups[gi];
					var group = new Serializer.Group
					{
						Index = gi,
						Name = miGroup.Name,
						Caption = miGroup.Caption,
						KeyTip = GetValue(miGroup.KeyTip),
						Application = AppNameMapInfo,
						SmallIconName = miGroup.GetSmallIcon(),
						IconDll = miGroup.GetIconDll(),
						Controls = GetControls(miGroup.Controls, miGroup.Name, tab.Name.Substring(3))
					};
					tab.Groups.Add(group);
				}

				ribbon.Tabs.Add(tab);
			}

			foreach (var contextualTabGroup in MapInfoApplication.Ribbon.ContextualTabGroups)
			{
				// Contextual tab indices restart at 0 inside each contextual group, so the same
				// Index can occur more than once among the saved tabs.
				for (var ti = 0; ti < contextualTabGroup.Tabs.Count; ti++)
				{
					var miTab = contextualTabGroup.Tabs[ti];
					var tab = new Serializer.Tab()
					{
						Index = ti,
						Name = miTab.Name,
						Caption = miTab.Caption,
						KeyTip = miTab.KeyTip,
						Application = AppNameMapInfo,
						IsContextual = true,
						Groups = new List<Serializer.Group>()
					};

					for (var gi = 0; gi < miTab.Groups.Count; gi++)
					{
						var miGroup = miTab.Groups[gi];
						var group = new Serializer.Group
						{
							Index = gi,
							Name = miGroup.Name,
							Caption = miGroup.Caption,
							KeyTip = GetValue(miGroup.KeyTip),
							Application = AppNameMapInfo,
							SmallIconName = miGroup.GetSmallIcon(),
							IconDll = miGroup.GetIconDll(),
							Controls = GetControls(miGroup.Controls, miGroup.Name, tab.Name.Substring(3))
						};
						tab.Groups.Add(group);
					}

					ribbon.Tabs.Add(tab);
				}
			}

			#endregion

			#region ContextMenus

			ribbon.ContextMenus = new List<Serializer.ContextMenu>();
			var cmIndex = 0;
			// Every ContextMenuId value is exported, indexed in enumeration order.
			foreach (ContextMenuId menu in (ContextMenuId[]) Enum.GetValues(typeof(ContextMenuId)))
			{
				var miContextMenu = MapInfoApplication.ContextMenus.GetContextMenu(menu);
				var contextMenu = new Serializer.ContextMenu
				{
					Name = menu.ToString(),
					Index = cmIndex,
					Controls = GetControls(miContextMenu.Controls, menu.ToString(), "")
				};
				ribbon.ContextMenus.Add(contextMenu);
				cmIndex++;
			}

			#endregion

			#region MiniToolBar

			// The counter is reused for the mini toolbar; it still advances for controls of
			// Unknown type that are dropped, so saved indices can have gaps.
			cmIndex = 0;
			ribbon.MapMiniToolBar = new Serializer.MiniToolbar()
			{
				Controls = new List<Serializer.Control>()
			};
			foreach (IMapInfoControl control in MapInfoApplication.ContextMenus.MapMiniToolBar.Controls)
			{
				var ctrl = GetControl(control, cmIndex, "", "");
				cmIndex++;
				if (ctrl.Type != Serializer.Control.TypeEnum.Unknown) ribbon.MapMiniToolBar.Controls.Add(ctrl);
			}

			#endregion

			// Stamps the MapInfo version and locale on the saved file.
			ribbon.VersionMapInfo = Gis.Version.ToString();
			ribbon.CultureMapInfo = Gis.SystemInfo.MiLocale;
			ribbon.Save(path, null, null, null, resourceDefaultNameSpace);
		}

		#region Properties

		/// <summary>
		/// Created once on first use; the StyleResources DLL path comes from the MapBasic
		/// ProgramDirectory$() function.
		/// </summary>
		private ResourceReader ResourceReader
		{
			get
			{
				if (_resourceReader == null)
				{
					string styleResourcesPath =
						Path.Combine(MapInfoApplication.EvalMapBasicCommand("ProgramDirectory$( ) "),
							"MapInfo.StyleResources.dll");

					_resourceReader = new ResourceReader() {FileName = styleResourcesPath};
				}

				return _resourceReader;
			}
		}

		/// <summary>
		/// Built once. For locale "en" the DLL sits in the program directory and the resource name
		/// is the parenthesised base name; other locales use a locale subfolder and append
		/// ResourceEndString to both DLL and resource names. Example: locale "de", not runtime,
		/// gives ProgramDirectory\de\MapInfo.Controls plus ResourceEndString plus ".dll". Runtime
		/// installs use MapInfo.Controls.RT.
		/// </summary>
		private MapInfoControlResourceReader MapInfoControlResourceReader
		{
			get
			{
				if (_mapInfoControlResourceReader == null)
				{
					string miLocation = MapInfoApplication.EvalMapBasicCommand("ProgramDirectory$( ) ");
					string locale = Gis.SystemInfo.MiLocale;
					var isEnglish = locale.IsEqual("en");
					string universalPathLocaleString = isEnglish
						? "(MapInfo.Controls.Properties.Resources)"
						: $"MapInfo.Controls.Properties.Resources.{locale}{ResourceEndString}";

					bool isRuntime = IsRuntime;
					string dllName = !isRuntime ? "MapInfo.Controls" : "MapInfo.Controls.RT";

					string universalPathDllString = locale == "en" ? "" : ResourceEndString;
					string resourcePath = locale == "en"
						? Path.Combine(miLocation, $"{dllName}{universalPathDllString}.dll")
						: Path.Combine(Path.Combine(miLocation, locale), $"{dllName}{universalPathDllString}.dll");


					_mapInfoControlResourceReader =
						new MapInfoControlResourceReader(resourcePath, universalPathLocaleString);
				}

				return _mapInfoControlResourceReader;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Snapshots one live control into a Serializer.Control, recursing into groups and
		/// galleries; the Requires* flags are always exported as None.
		/// </summary>
		private Serializer.Control GetControl(IMapInfoControl miControl, int index, string parentName,
			string tabName)
		{
			var control = new Serializer.Control()
			{
				#region Generell

				Index = index,
				Name = miControl.Name,
				Caption = miControl.Caption,
				KeyTip = GetValue(miControl.KeyTip),
				Enabled = miControl.Enabled,
				SmallIconName = ResourceReader.GetSmallIconName(miControl.Name, parentName, tabName, miControl.ControlType),
				LargeIconName = ResourceReader.GetLargeIconName(miControl.Name, parentName, tabName, miControl.ControlType),
				Application = AppNameMapInfo,
				Type = GetControlType(miControl.ControlType),

				RequiresEditable = Serializer.Control.BoolEnum.None,
				RequiresMappable = Serializer.Control.BoolEnum.None,
				RequiresReadOnly = Serializer.Control.BoolEnum.None,
				RequiresSelection = Serializer.Control.BoolEnum.None,
				RequiresFrontWindow = Serializer.Control.FrontWindowEnum.None,

				#endregion
			};

			#region Icon-Dll

			// Icons found by the reader live in MapInfo.StyleResources, so the DLL is set whenever
			// either icon name was found.
			control.IconDll = control.SmallIconName.IsNotEmpty() || control.LargeIconName.IsNotEmpty()
				? "MapInfo.StyleResources"
				: "";

			#endregion

			#region ToolTip

			// FirstOrDefault on the dictionary yields a pair with a null Key when nothing matches,
			// which the check below relies on.
			var toolTip = MapInfoControlResourceReader.CommandToolTipsDictionary.FirstOrDefault(x =>
				x.Key.IsEqual(control.Name.ReplaceWith("Button", "")));
			if (toolTip.Key != null && toolTip.Value != null)
			{
				control.ToolTipDescription = toolTip.Value.TooltipDescription;
				control.ToolTipText = toolTip.Value.TooltipText;
				control.ToolTipDisabledText = toolTip.Value.ToolTipDisabledText;
				control.KeyGesture = toolTip.Value.KeyGesture;
			}

			#endregion

			#region Visible

			// Only a visible control sets Visible; hidden ones keep the entry's default.
			if (miControl.Visible)
				control.Visible = miControl.Visible;

			// The help id is kept only when its text parses as an integer.
			if (miControl.ContextHelpIdentifier != null && int.TryParse(miControl.ContextHelpIdentifier.ToString(),
				    out int helpId))
			{
				control.HelpId = helpId;
			}

			#endregion

			if (miControl is IRibbonButtonControl toggleButtonControl)
			{
				control.IsToggle = toggleButtonControl.IsToggle;
				control.IsSelected = toggleButtonControl.IsSelected;
			}

			if (miControl is ICommandControl commandControl)
			{
				// If reading CommandId throws, the exception is swallowed and Calling stays unset.
				try
				{
					control.Calling = commandControl.CommandId.ToString();
				}
				catch
				{
				}
			}

			if (miControl is IRibbonToolButtonControl toolCommandControl)
			{
				control.Cursor = toolCommandControl.Cursor;
				control.ModifierKeys = toolCommandControl.BModifierKeys;
				control.DrawMode = toolCommandControl.DrawMode;
			}

			if (miControl is IImageControl imageCommandControl)
			{
				control.IsLarge = imageCommandControl.IsLarge;
			}

			if (miControl is IStackPanel stackPanel)
			{
				switch (stackPanel.Orientation)
				{
					case Orientation.Horizontal:
						control.Orientation = Serializer.Control.OrientationEnum.Horizontal;
						break;
					case Orientation.Vertical:
						control.Orientation = Serializer.Control.OrientationEnum.Vertical;
						break;
				}
			}

			if (miControl is IControlGroup controlGroup)
			{
				control.Controls = GetControls(controlGroup.Controls, miControl.Name, tabName);
			}

			if (miControl is IRibbonGalleryControl galleryControl)
			{
				control.Inline = galleryControl.Inline;
				control.Controls = GetControls(galleryControl, miControl.Name, tabName);
			}

			// Gallery items are always exported as large, overriding the IsLarge read above.
			if (miControl is IRibbonGalleryItem)
			{
				control.IsLarge = true;
			}

			// Empty strings become null so these fields can be left out when serialized.
			if (string.IsNullOrEmpty(control.Name))
				control.Name = null;
			if (string.IsNullOrEmpty(control.Comment))
				control.Comment = null;
			return control;
		}

		/// <summary>
		/// Exports a gallery by passing both its groups and its menu items to the list overload.
		/// </summary>
		private List<Serializer.Control> GetControls(IRibbonGalleryControl ribbonGalleryControl, string parentName,
			string tabName)
		{
			return GetControls(ribbonGalleryControl.Groups, ribbonGalleryControl.MenuItems, parentName, tabName);
		}

		#endregion

		#endregion
	}
}
