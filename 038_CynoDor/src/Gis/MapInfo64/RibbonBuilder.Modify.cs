/*
 * Configures MapInfo ribbon controls from serialized Control descriptions. GetDelegateCommand
 * turns a control's RequireFlags combination into a DelegateCommand whose enable predicate ANDs
 * state checks such as IsTable or MapIsActive, and wraps it with CommandAdapters. The Modify
 * methods copy icons, cursors, toggle state, orientation and layout from a Serializer.Control onto
 * the matching ribbon interface; the button, check box and tool variants return the id the control
 * was given. A split button takes its look and command from its first command button, and a
 * tool-type split button's click goes through OnSplitButtonClick and ActivateTool to
 * MapInfoApplication.SetCurrentCustomTool. ContainsControl searches every tab and group
 * recursively by unique name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using CynoDor.Gis.MapInfo64.Error;
using CynoDor.Gis.MapInfo64.Serializer;
using MapInfo.Types;

namespace CynoDor.Gis.MapInfo64
{
    public partial class RibbonBuilder
    {
        #region Methods

        /// <summary>
        /// The switch matches the exact flag combination, not individual bits. Each branch builds
        /// the command with OnButtonClick and the control's calling string, and differs only in the
        /// predicate. For example, Editable | Table yields the predicate IsEditable() &amp;&amp;
        /// IsTable(), so the command is enabled only while both checks hold.
        /// </summary>
        private ICommandContract GetDelegateCommand(Serializer.Control control, string calling)
	{
	        switch (control.RequireFlags)
            {
                // No predicate is passed for None, so the command is not tied to any application
                // state.
                case (Serializer.Control.RequireFlagsEnum.None):
			return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, calling));
                case Serializer.Control.RequireFlagsEnum.Mappable:
                            return CommandAdapters.ViewToContractAdapter(
                        new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsMappable(),
                            calling));
                case Serializer.Control.RequireFlagsEnum.Editable:
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsEditable(), calling));
                case Serializer.Control.RequireFlagsEnum.Table:
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsTable(), calling));
                case (Serializer.Control.RequireFlagsEnum.Mappable | Serializer.Control.RequireFlagsEnum.Table):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsMappable() && IsTable(), calling));
                case (Serializer.Control.RequireFlagsEnum.Editable | Serializer.Control.RequireFlagsEnum.Table):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsEditable() && IsTable(), calling));
                // ReadOnly appears here only in combination with Table or Selection. ReadOnly on
                // its own falls through to the default branch.
                case (Serializer.Control.RequireFlagsEnum.ReadOnly | Serializer.Control.RequireFlagsEnum.Table):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsReadOnly() && IsTable(), calling));
                case Serializer.Control.RequireFlagsEnum.Selection:
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsSelection(), calling));
                case (Serializer.Control.RequireFlagsEnum.Mappable | Serializer.Control.RequireFlagsEnum.Selection):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsMappable() && IsSelection(), calling));
                case (Serializer.Control.RequireFlagsEnum.ReadOnly | Serializer.Control.RequireFlagsEnum.Selection):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsReadOnly() && IsSelection(), calling));
                case (Serializer.Control.RequireFlagsEnum.Editable | Serializer.Control.RequireFlagsEnum.Selection):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsEditable() && IsSelection(), calling));
                case (Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.Table):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsSelection() && IsTable(), calling));
                case (Serializer.Control.RequireFlagsEnum.Editable | Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.Table):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsEditable() && IsSelection() && IsTable(), calling));
                case (Serializer.Control.RequireFlagsEnum.FrontWindowBrowser):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => BrowserIsActive(), calling));
                case  (Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.FrontWindowBrowser):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsSelection() && BrowserIsActive(), calling));
                case (Serializer.Control.RequireFlagsEnum.Editable | Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.FrontWindowBrowser):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsEditable() && IsSelection() && BrowserIsActive(), calling));
                case (Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.Table | Serializer.Control.RequireFlagsEnum.FrontWindowBrowser):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsSelection() && IsTable() && BrowserIsActive(), calling));
                case (Serializer.Control.RequireFlagsEnum.Editable | Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.Table | Serializer.Control.RequireFlagsEnum.FrontWindowBrowser):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsEditable() && IsSelection() && IsTable() && BrowserIsActive(), calling));
                case Serializer.Control.RequireFlagsEnum.FrontWindowLayout:
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => LayoutIsActive(), calling));
                case (Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.FrontWindowLayout):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsSelection() && LayoutIsActive(), calling));
                case (Serializer.Control.RequireFlagsEnum.Editable | Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.FrontWindowLayout):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsEditable() && IsSelection() && LayoutIsActive(), calling));
                case (Serializer.Control.RequireFlagsEnum.Editable | Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.Table | Serializer.Control.RequireFlagsEnum.FrontWindowLayout):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsEditable() && IsSelection() &&  IsTable() && LayoutIsActive(),calling));
                case (Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.Table | Serializer.Control.RequireFlagsEnum.FrontWindowLayout):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsSelection() &&  IsTable() && LayoutIsActive(), calling));
                    // FrontWindowMap alone and Mappable | FrontWindowMap share this branch. The
                    // predicate checks only MapIsActive, so the Mappable bit adds no IsMappable
                    // check here.
                    case Serializer.Control.RequireFlagsEnum.FrontWindowMap:
                    case (Serializer.Control.RequireFlagsEnum.Mappable | Serializer.Control.RequireFlagsEnum.FrontWindowMap):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => MapIsActive(), calling));
                    case (Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.FrontWindowMap):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsSelection() && MapIsActive(), calling));
                    case (Serializer.Control.RequireFlagsEnum.Editable | Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.FrontWindowMap):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsEditable() && IsSelection() && MapIsActive(), calling));
                    case (Serializer.Control.RequireFlagsEnum.Table  | Serializer.Control.RequireFlagsEnum.FrontWindowMap):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick,  param => IsTable()  && MapIsActive(), calling));
                    case (Serializer.Control.RequireFlagsEnum.Editable | Serializer.Control.RequireFlagsEnum.Table | Serializer.Control.RequireFlagsEnum.FrontWindowMap):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsEditable() && IsTable() && MapIsActive(), calling));
                    case (Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.Table | Serializer.Control.RequireFlagsEnum.FrontWindowMap):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsSelection() && IsTable()  && MapIsActive(), calling));
                    case (Serializer.Control.RequireFlagsEnum.Editable | Serializer.Control.RequireFlagsEnum.Selection | Serializer.Control.RequireFlagsEnum.Table | Serializer.Control.RequireFlagsEnum.FrontWindowMap):
                            return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, param => IsEditable() && IsSelection() && IsTable() && MapIsActive(), calling));
               // Any combination not listed, for example Mappable | Editable, gets a command with
               // no predicate, the same as None.
               default:
			return CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnButtonClick, calling));
       
            }
	}

	/// <summary>
	/// Does the ribbon contain the control indicated by mapInfoControl
	/// </summary>
	public bool ContainsControl(IMapInfoControl mapInfoControl)
	{
		var controlName = mapInfoControl.Name; 
		// Only the children of each group are searched, not the tab or group names. The first
		// match ends the search.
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
 
	/// <summary>
	/// Depth-first search. Each child's name is first made unique with AddInName through
	/// GetUniqueName and then compared with the wanted control's name. A match anywhere in a
	/// child's subtree returns true straight away.
	/// </summary>
	private bool ContainsControl(IEnumerable<IMiXml> children, IMapInfoControl mapInfoControl)
	{
		// The explicit enumerator sits in a using block, so it is disposed even when the method
		// returns early on a match.
		using (var childEnumerator = children.GetEnumerator())
		{
			while (childEnumerator.MoveNext())
			{
				var child = childEnumerator.Current;
				if (GetUniqueName(child.Name,AddInName).IsEqual(mapInfoControl.Name, true))
				{
					return true;
				}
				if (ContainsControl(child.Children, mapInfoControl))
				{
					return true;
				}
			}
		}
		return false;
	}

    /// <summary>
    /// Handler shared by every command that GetDelegateCommand builds. A null parameter is ignored;
    /// any other parameter is turned into a string and raised with the control info through
    /// OnCommandEvent.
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
            // Exceptions thrown while the event is raised are logged and not rethrown, so they do
            // not leave the click handler.
            ErrorHandler.Write(ex);
        }
    }

/// <summary>
/// Each property sits in its own try block, so a failure on one, such as an icon that cannot be
/// resolved, does not stop the others being applied.
/// </summary>
private void ModifyImageControl(IImageControl miCtrl, Serializer.Control control)
	{
		try
		{
			// An icon is set only when a name is given and GetUri returns a URI, so otherwise the
			// control keeps the icon it already has.
			if (!string.IsNullOrEmpty(control.SmallIconName))
			{
				var uri = GetUri(control.SmallIconName, control.IconDLL);
				if (uri.IsNotNull())
				{
					miCtrl.SmallIcon = uri;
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
                var uri = GetUri(control.LargeIconName, control.IconDLL);
                if (uri.IsNotNull())
                {
                    miCtrl.LargeIcon = uri;
                }
            }
        }
        catch (Exception ex)
        {
            ErrorHandler.Write(ex);
        }

        try
        {
            // IsLarge is nullable. Null leaves the control's current size alone, while an explicit
            // false sets it to small.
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
            // Only controls whose Application matches this add-in's name are aligned left, and
            // only when they are not large. A null IsLarge counts as not large here.
            if (control.Application.IsEqual(this.AddInName, true) && miCtrl is IMapInfoControl)
	        {
	            var mapInfoControl = (IMapInfoControl) miCtrl;
                if (!control.IsLarge.GetValueOrDefault(false))
	                {
	                    mapInfoControl.HorizontalAlignment = HorizontalAlignment.Left;
	                }
	        }
        }
        catch (Exception ex)
        {
            ErrorHandler.Write(ex);
        }
	}

	/// <summary>
	/// Check boxes get only the command setup, with no images, and the method returns the CommandId
	/// assigned during that setup.
	/// </summary>
	private int ModifyCheckBox(IRibbonCheckBox miCtrl, Serializer.Control control)
	{
		this.ModifyCommandControl(miCtrl, control);
		return miCtrl.CommandId;
	}

	private int ModifyButton(IRibbonButtonControl miCtrl, Serializer.Control control)
	{  
		this.ModifyCommandControl(miCtrl, control);
        this.ModifyImageControl(miCtrl,control);
		// Toggle state is copied only when IsToggle is true, so a false value never clears a
		// toggle the button already has.
		if (control.IsToggle)
		{
			miCtrl.IsToggle = control.IsToggle;
			miCtrl.IsSelected = control.IsSelected;
		}
		return miCtrl.CommandId;
	}

	/// <summary>
	/// Unlike buttons, a tool button returns its ToolButtonId. The cursor is replaced only when a
	/// cursor name is given, but DrawMode and ModifierKeys are always overwritten.
	/// </summary>
	private int ModifyToolButton(IRibbonToolButtonControl miCtrl, Serializer.Control control)
	{
		this.ModifyCommandControl(miCtrl, control);
        this.ModifyImageControl(miCtrl,control);

		if (!string.IsNullOrEmpty(control.Cursor))
		{
			miCtrl.Cursor = GetCursor(control.Cursor, control.CursorDLL);
		}
		miCtrl.DrawMode = control.DrawMode;
		miCtrl.BModifierKeys = control.ModifierKeys;
		return miCtrl.ToolButtonId;
	}

	/// <summary>
	/// Writes into the serialized control itself. It copies icons, draw mode, command id, calling
	/// string and tooltips from the first command button, so the later image and command setup uses
	/// those values.
	/// </summary>
	private void ModifySplitButton(IRibbonSplitControl miCtrl, Serializer.Control control)
	{
		var picture = GetFirstCommandButton(control);
		if (picture != null)
		{
			control.SmallIconName = picture.SmallIconName; 
			control.LargeIconName = picture.LargeIconName;
			control.IconDLL = picture.IconDLL;
			// The first button's cursor and cursor DLL are copied only when the split control
			// already has a non-empty Cursor.
			if (!String.IsNullOrEmpty(control.Cursor))
			{
				control.Cursor = picture.Cursor;
				control.CursorDLL = picture.CursorDLL;
			}
			control.DrawMode = picture.DrawMode;
			control.CommandId = picture.CommandId;
            control.Calling = picture.Calling;
            control.ToolTipDescription = picture.ToolTipDescription;
            control.ToolTipDisabledText = picture.ToolTipDisabledText;
            control.ToolTipText = picture.ToolTipText;
            // When the first button is a tool, the click is routed to OnSplitButtonClick with that
            // tool's UniqueName as the parameter, so clicking selects the tool instead of raising
            // a command event.
            if (picture.Type == Serializer.Control.TypeEnum.ToolButton)
			{
				miCtrl.Command = CommandAdapters.ViewToContractAdapter(new DelegateCommand(CmdControlInfo.FromControl(control), OnSplitButtonClick, picture.UniqueName));
				miCtrl.CommandParameter = picture.UniqueName;
			}
			else
			{
				ModifyCommandControl(miCtrl, control);
			}
		}
        // Runs even when no command button was found, in which case the split control's own icon
        // names are used.
        this.ModifyImageControl(miCtrl,control);
	}

	private void ModifyContextMenuItem(IContextMenuMenuItem miCtrl, Serializer.Control control)
	{
		ModifyCommandControl(miCtrl, control);
        this.ModifyImageControl(miCtrl,control);
	}

	/// <summary>
	/// Follows the same pattern as OnButtonClick: a null parameter is ignored and exceptions are
	/// logged. The parameter is read as the name of the tool to activate.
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
	/// Looks up the ribbon control by name. Only an enabled control with a positive ControlId
	/// becomes the current custom tool; a missing, disabled or unnumbered control is ignored
	/// without an error.
	/// </summary>
	private void ActivateTool(string controlName)
	{
	    if (string.IsNullOrEmpty(controlName))
	    {
	        return;
	    }
		var control = GetMIRibbonControl(controlName, null) ;
	    if (control != null && control.Enabled)
	    {
	        var id = control.ControlId;
	        if (id > 0)
	        {
	            MapInfoApplication.SetCurrentCustomTool(id);
	        }
	    }
	}

	/// <summary>
	/// Drop-down buttons receive image settings only, with no command setup here.
	/// </summary>
	private void ModifyDropDownButton(IRibbonDropDownControl miCtrl, Serializer.Control control)
	{
        this.ModifyImageControl(miCtrl,control);
	}

	/// <summary>
	/// Puts all child controls inside one new WrapPanel, unless a WrapPanel child already exists or
	/// there are no children. For example, three buttons become a single WrapPanel child that holds
	/// those three buttons and takes the group's orientation.
	/// </summary>
	private void ModifyDropDownMenuGroup(IRibbonDropDownControl miCtrl, Serializer.Control control)
	{
		if (control.Controls.FirstOrDefault(childControl => childControl.Type == Serializer.Control.TypeEnum.WrapPanel) == null && control.Controls.Count > 0)
		{
			var wrapPanel = CreateWrapPanel(control.Controls, control.Orientation);
			control.Controls = new List<Serializer.Control>() {wrapPanel};
			// The wrap panel was given this same orientation, so the group's orientation stays
			// unchanged.
			control.Orientation = wrapPanel.Orientation;
		}
	}

	/// <summary>
	/// The name is "c" followed by the 32 hex digits of a new Guid with its dashes removed, so it
	/// is unique per call and always starts with a letter. Each panel has Index 1, an empty
	/// caption, and is enabled and visible.
	/// </summary>
	public Serializer.Control CreateWrapPanel(List<Serializer.Control> controls, Serializer.Control.OrientationEnum orientation)
	{
		return new Serializer.Control()
		{
			Type = Serializer.Control.TypeEnum.WrapPanel,
			Name = @"c"+Guid.NewGuid().ToString().Replace("-",""),
			Index = 1,
			Controls = controls,
			Caption = string.Empty,
			Enabled = true,
			Visible = true,
			Orientation = orientation
		};
        }

	/// <summary>
	/// Every value other than Horizontal, including any future enum member, is mapped to Vertical.
	/// </summary>
	private void ModifyStackPanel(IStackPanel miCtrl, Serializer.Control control)
	{
		miCtrl.Orientation = control.Orientation == Serializer.Control.OrientationEnum.Horizontal ? System.Windows.Controls.Orientation.Horizontal : System.Windows.Controls.Orientation.Vertical;
	}
	#endregion
}
}
