using System;
using System.Collections.Generic;
using System.Linq;
using CynoDor.Gis.MapInfo64.Contracts;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    /// <summary>
    /// Helper class to get common controls.
    /// </summary>
    public class Controls
    {
        private static string GetNewName(Control.TypeEnum controlType)
        {
            // Builds a unique name from the type and a GUID with the dashes removed. For example,
            // a button gets "Button" followed by 32 hex characters.
            return $"{controlType}{Guid.NewGuid().ToString().Replace("-", "")}";
        }

        /// <summary>
        /// SEPARATOR FOR CONTEXT MENU
        /// Get a control as a ribbon menu item separator.
        /// </summary>
        /// <param name="index">The position order in the parent.</param>
        /// <returns>A separator control.</returns>
        public static Control GetSeparator(int index)
        {
            // Separators get a generated name, so each call gives a distinct control even at the
            // same index.
            return new Control()
            {
                Type = Control.TypeEnum.ContextMenuSeparator,
                Name = GetNewName(Control.TypeEnum.ContextMenuSeparator),
                Index = index,
                Visible = true,
                Enabled = true
            };
        }

        /// <summary>
        /// BUTTON for drop down or split button
        /// </summary>
        /// <param name="index">The position order in the parent.</param>
        /// <param name="icon">(Optional) icon to use (naming is the same as the XSHD file).</param>
        /// <param name="iconDll">(Optional) icon DLL to use (naming is the same as the XSHD file).</param>
        /// <returns>A basic button control.</returns>
        public static Control GetButton(int index, string icon = null, string iconDll = "")
        {
            // IsLarge is true only when the icon name contains "32". With no icon, IsLarge stays
            // null and the attribute is not written.
            return new Control()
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
                // no need to set Orientation to Horizontal (because it common for all the buttons)
            };
        }

        /// <summary>
        /// Split button is similar to a button. The colour is different as is part of menu group.
        /// A menu group can have multiple split buttons (horizontal in menu) or a drop down (vertical in menu).
        /// It's a BUTTON + Controls property for sub-menus.
        /// </summary>
        /// <param name="name">The ribbon name of the control.</param>
        /// <param name="caption">The dispaly caption of the control/button.</param>
        /// <param name="index">The position order in the parent.</param>
        /// <param name="icon">(Optional) icon to use (naming is the same as the XSHD file).</param>
        /// <param name="iconDll">(Optional) icon DLL to use (naming is the same as the XSHD file).</param>
        /// <returns></returns>
        public static Control GetSplitButton(string name, string caption, int index, string icon = null, string iconDll = "")
        {
            // Starts from a plain button, which gives it the icon handling, and then replaces the
            // generated name with the caller's name.
            var button = GetButton(index, icon, iconDll);
            button.Name = name;
            button.Caption = caption;
            button.Type = Control.TypeEnum.SplitButton;
            // Split buttons hold their sub-menu items, so they get an empty child list.
            button.Controls = new List<Control>();

            return button;
        }

        /// <summary>
        /// Drop down menu group in control menu (drop down box of buttons)
        /// </summary>
        /// <param name="name">The ribbon name of the control.</param>
        /// <param name="caption">The dispaly caption of the control/button.</param>
        /// <param name="index">The position order in the parent.</param>
        /// <param name="orientation">Vertical or horizontal around the menu/corners.</param>
        /// <returns></returns>
        public static Control GetDropDownMenuGroup(string name, string caption, int index, Control.OrientationEnum orientation = Control.OrientationEnum.Horizontal)
        {
            // The group starts with an empty child list ready for its buttons. Orientation
            // defaults to Horizontal, and a non-None value is written to the XML.
            return new Control()
            {
                Controls = new List<Control>(),
                Name = name,
                Caption = caption,
                Index = index,
                Orientation = orientation,
                Type = Control.TypeEnum.DropDownMenuGroup,
                Visible = true,
                Enabled = true,
            };
        }

        /// <summary>
        /// Approriation control for our developer menu (or at least use this as a starting point).
        /// </summary>
        /// <param name="index">The position order in the parent.</param>
        /// <param name="name">The ribbon name of the control.</param>
        /// <param name="caption">The dispaly caption of the control/button.</param>
        /// <param name="helpId">The help id of the button (used for mapping to XSHD file).</param>
        /// <param name="icon">(Optional) icon to use (naming is the same as the XSHD file).</param>
        /// <param name="iconDll">(Optional) icon DLL to use (naming is the same as the XSHD file).</param>
        /// <returns></returns>
        public static Control GetDeveloperControl(int index, string name, string caption, int helpId, string icon, string iconDll = "")
        {
            var control = GetButton(index, icon, iconDll);
            control.Name = name;
            control.Caption = caption;
            // The tooltip text repeats the caption, and the description marks the button as a
            // developer tool.
            control.ToolTipDescription = "Developer";
            control.ToolTipText = caption;
            control.HelpId = helpId;
            return control;
        }
    }
}
