/*
 * Factory helpers that build visible, enabled Control instances for ribbon layouts. GetSplitButton
 * and GetDeveloperControl start from GetButton, so they keep its icon handling, then replace its
 * generated name with the caller's.
 */
using System;
using System.Linq;
using System.Collections.Generic;

namespace CynoDor.Gis.MapInfo64.Serializer
{
	public class Controls
	{
		/// <summary>
		/// Builds the name from the control type followed by the 32 hex digits of a new GUID with
		/// its dashes stripped, so repeated calls give distinct names.
		/// </summary>
		private static string GetNewName(Control.TypeEnum controlType)
		{
			return $"{controlType}{Guid.NewGuid().ToString().Replace("-", "")}";
		}
		public static Control GetSeparator(int index)
		{
			return new Control
			{
				Type = Control.TypeEnum.ContextMenuSeparator,
				Name = GetNewName(Control.TypeEnum.ContextMenuSeparator),
				Index = index,
				Visible = true,
				Enabled = true,
			};
		}
		/// <summary>
		/// Derives both icon sizes from one name by swapping 32 and 16: "zoom32" gives small
		/// "zoom16", large "zoom32" and IsLarge true, "zoom16" gives IsLarge false, and a null icon
		/// leaves all three null.
		/// </summary>
		public static Control GetButton(int index, string icon = null, string iconDll = "")
		{
			return new Control
			{
				Type = Control.TypeEnum.Button,
				Name = GetNewName(Control.TypeEnum.Button),
				Index = index,
				Visible = true,
				Enabled = true,
				SmallIconName = icon?.Replace("32", "16"),
				LargeIconName = icon?.Replace("16", "32"),
				IsLarge = icon?.Contains("32"),
				IconDll = iconDll,
			};
		}
		/// <summary>
		/// The split button gets an empty child list, so controls can be added to it straight away.
		/// </summary>
		public static Control GetSplitButton(string name, string caption, int index, string icon = null, string iconDll = "")
		{
			Control result = GetButton(index, icon, iconDll);
			result.Name = name;
			result.Caption = caption;
			result.Type = Control.TypeEnum.SplitButton;
			result.Controls = new List<Control>();
			return result;
		}
		public static Control GetDropDownMenuGroup(string name, string caption, int index, Control.OrientationEnum orientation = Control.OrientationEnum.Horizontal)
		{
			return new Control
			{
				Controls = new List<Control>(),
				Name = name,
				Caption = caption,
				Index = index,
				Orientation = orientation,
				Type = Control.TypeEnum.DropDownMenuGroup,
				Visible = true,
				Enabled = true
			};
		}
		public static Control GetDeveloperControl(int index, string name, string caption, int helpId, string icon, string iconDll = "")
		{
			Control result = GetButton(index, icon, iconDll);
			result.Name = name;
			result.Caption = caption;
			result.ToolTipDescription = "Developer";
			result.ToolTipText = caption;
			result.HelpId = helpId;
			return result;
		}
	}
}
