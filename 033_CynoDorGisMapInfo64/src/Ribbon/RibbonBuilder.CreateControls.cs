/*
 * Turns serialized control descriptions into controls in a host ribbon or menu collection, and
 * wires up their commands. GetInsertControl checks a description, works out the insert position,
 * and inserts a control of the matching type. For text and combo boxes it instead builds a WPF
 * panel and inserts that as a custom control. GetControlStackPanel supplies that panel's outer
 * container, with an optional caption. The WPF input controls are also kept in WindowsControlList,
 * and their event handlers get their data through Tag lists. ModifyCommandControl sets a key
 * gesture, a command id or a command from GetDelegateCommand on a command control, using the same
 * description.
 */
using CynoDor.Extensions;
using CynoDor.Gis.MapInfo64.Extensions;
using CynoDor.Gis.MapInfo64.Serializer;
using MapInfo.Types;
using System;
using System.AddIn.Pipeline;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Control = CynoDor.Gis.MapInfo64.Serializer.Control;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
    /// <summary>
    /// Diese Klasse unterstüzt bei der Bearbeitung der Symbolleisten und dem Ribbon.
    /// </summary>
    public partial class RibbonBuilder
    {
        #region Creates, Inserts, ... Controls

        /// <summary>
        /// Versucht ein Steuerelement einzufügen.
        /// </summary>
        private IMapInfoControl GetInsertControl(IMapInfoControlCollection controls, Control control)
        {
            // Inserts one control described by the serializer into the given collection and
            // returns what the collection's Insert gives back. A missing Name stops the whole
            // insert with an exception, although the insert itself uses UniqueName.
            int intIndex;
            if (string.IsNullOrEmpty(control.Name))
            {
                throw new Exception("Das Steuerelement mit der Beschriftung " + StringExtensions.Highlight(control.Caption) + " vom Typ " + StringExtensions.Highlight(control.Type.ToString()) + " hat keinen Namen.");
            }
            // The position comes from GetIndex, which gets the requested Index, the current
            // collection size and MaxIndex, so all cases below insert at the same computed place.
            intIndex = GetIndex(control.Index, controls.Count, control.MaxIndex);
            // Most types map one to one onto the host ControlType with the caption as given. Only
            // the two separator, menu group and WPF cases treat the caption differently.
            switch (control.Type)
            {
                case Control.TypeEnum.Button:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.Button));
                case Control.TypeEnum.ToolButton:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.ToolButton));
                case Control.TypeEnum.RibbonButtonPanel:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.RibbonButtonPanel));
                case Control.TypeEnum.RibbonSeparator:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.RibbonSeparator));
                case Control.TypeEnum.ContextMenuItem:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.ContextMenuItem));
                case Control.TypeEnum.ContextMenuSeparator:
                    // Context menu separators are inserted without any caption, even if the
                    // description has one.
                    return (controls.Insert(intIndex, control.UniqueName, null, ControlType.ContextMenuSeparator));
                case Control.TypeEnum.MenuItemSeparator:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.MenuItemSeparator));
                case Control.TypeEnum.DropDownButton:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.DropDownButton));
                case Control.TypeEnum.RibbonMenuItem:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.RibbonMenuItem));
                case Control.TypeEnum.SplitButton:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.SplitButton));
                case Control.TypeEnum.DropDownMenuGroup:
                    // A null caption is replaced by an empty string for menu groups, so the host
                    // never gets null here.
                    return (controls.Insert(intIndex, control.UniqueName, (!string.IsNullOrEmpty(control.Caption) ? control.Caption : ""), ControlType.DropDownMenuGroup));
                case Control.TypeEnum.GalleryControl:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.GalleryControl));
                case Control.TypeEnum.GalleryItem:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.GalleryItem));
                case Control.TypeEnum.GalleryGroup:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.GalleryGroup));
                case Control.TypeEnum.CustomControl:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.CustomControl));
                case Control.TypeEnum.TextBlock:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.TextBlock));
                case Control.TypeEnum.Image:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.Image));
                case Control.TypeEnum.BackStageTabItem:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.BackStageTabItem));
                case Control.TypeEnum.BackStageButton:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.BackStageButton));
                case Control.TypeEnum.BackStageTabSection:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.BackStageTabSection));
                case Control.TypeEnum.BackStageSeparator:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.BackStageSeparator));
                case Control.TypeEnum.StackPanel:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.StackPanel));
                case Control.TypeEnum.WrapPanel:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.WrapPanel));
                case Control.TypeEnum.CheckBox:
                    return (controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.CheckBox));
                case Control.TypeEnum.TextBox:
                    {
                        // Width defaults to 100 when the description gives zero or less. If
                        // Calling is set, 24 is taken off the text box, e.g. Width 0 with Calling
                        // "Find" gives 100 - 24 = 76.
                        var intW = control.Width > 0 ? control.Width : 100;
                        var stkVis = GetControlStackPanel(control);
                        var stk = new StackPanel { Orientation = Orientation.Horizontal, Margin = new Thickness(5, 0, 5, 0) };
                        // The text box's Name is the control's UniqueName, which lets it be told
                        // apart later in WindowsControlList and in the button's Tag.
                        var txtVis = new TextBox { Name = control.UniqueName, Text = control.Text, Width = string.IsNullOrEmpty(control.Calling) ? intW : intW - 24, Margin = new Thickness(0) };
                        stk.Children.Add(txtVis);
                        // The icon button is added only when both Calling and SmallIconName are
                        // set. Without an icon, Calling still hooks up the key handler below, but
                        // no button appears.
                        if (!string.IsNullOrEmpty(control.Calling) && !string.IsNullOrEmpty(control.SmallIconName))
                        {
                            var uri = GetUri(control.SmallIconName, control.IconDll);
                            var btnVis = new Button
                            {
                                Tag = new List<string> { txtVis.Name, control.Calling, control.CallingParameters },
                                Content = uri != null ? new Image { Source = new BitmapImage(GetUri(control.SmallIconName, control.IconDll)) } : null,
                                Margin = new Thickness(0),
                                Height = txtVis.Height,
                                BorderThickness = new Thickness(0),
                                Background = Brushes.Transparent
                            };
                            btnVis.Click += TextBoxButton_Click;
                            stk.Children.Add(btnVis);
                        }
                        // The inner horizontal row goes inside the outer panel, so the caption
                        // from GetControlStackPanel sits beside or above the row, depending on the
                        // panel's orientation.
                        stkVis.Children.Add(stk);
                        WindowsControlList.Add(txtVis);
                        // The WPF panel is hosted as a CustomControl. If the returned control is
                        // not an IRibbonCustomControl, no content is set and the panel is not
                        // shown.
                        var ctrl = controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.CustomControl);
                        (ctrl as IRibbonCustomControl)?.SetContent(new NativeHandleContractInsulator(FrameworkElementAdapters.ViewToContractAdapter(stkVis)));
                        if (!string.IsNullOrEmpty(control.Calling))
                        {
                            // Unlike the button's Tag, the text box Tag holds only Calling and
                            // CallingParameters, two entries, for TxtBox_KeyUp.
                            txtVis.Tag = new List<string> { control.Calling, control.CallingParameters };
                            txtVis.KeyUp += TxtBox_KeyUp;
                        }
                        return ctrl;
                    }
                case Control.TypeEnum.ComboBox:
                    {
                        var stkVis = GetControlStackPanel(control);
                        var stk = new StackPanel { Orientation = Orientation.Horizontal, Margin = new Thickness(5, 0, 5, 0) };
                        // The combo box defaults to 100 wide and 26 high when the description
                        // gives zero or less. Its width is not reduced for the button.
                        var cboxVis = new ComboBox { Name = control.UniqueName, Width = control.Width > 0 ? control.Width : 100, Height = control.Height > 0 ? control.Height : 26, Margin = new Thickness(0) };
                        stk.Children.Add(cboxVis);
                        // Here the button only needs Calling. Without SmallIconName it is still
                        // added, but has no content.
                        if (!string.IsNullOrEmpty(control.Calling))
                        {
                            var btnVis = new Button
                            {
                                Tag = new List<string> { cboxVis.Name, control.Calling, control.CallingParameters },
                                Content = !string.IsNullOrEmpty(control.SmallIconName) ? new Image { Source = new BitmapImage(GetUri(control.SmallIconName, control.IconDll)) } : null,
                                Margin = new Thickness(0),
                                Height = cboxVis.Height,
                                BorderThickness = new Thickness(0),
                                Background = Brushes.Transparent
                            };
                            btnVis.Click += ComboBoxButton_Click;
                            stk.Children.Add(btnVis);
                        }
                        stkVis.Children.Add(stk);
                        WindowsControlList.Add(cboxVis);
                        var ctrl = controls.Insert(intIndex, control.UniqueName, control.Caption, ControlType.CustomControl);
                        (ctrl as IRibbonCustomControl)?.SetContent(new NativeHandleContractInsulator(FrameworkElementAdapters.ViewToContractAdapter(stkVis)));
                        if (!string.IsNullOrEmpty(control.Calling))
                        {
                            // SelectionChanged is subscribed only when Calling is set, so a combo
                            // box without Calling is shown but raises nothing through this code.
                            cboxVis.Tag = new List<string> { control.Calling, control.CallingParameters };
                            cboxVis.SelectionChanged += ComboBox_SelectionChanged;
                        }
                        return ctrl;
                    }
            }
            // A type without a case above falls through to null, so callers must expect no
            // control.
            return null;
        }

        /// <summary>
        /// Builds the outer panel for a WPF custom control, with the orientation taken from the
        /// description. When PreMi1903 is false, the panel gets a light grey background of RGB 245,
        /// 245, 245; otherwise it has none. A non-empty caption becomes a TextBlock as its first
        /// child, with 5 px left, right and bottom margins.
        /// </summary>
        private StackPanel GetControlStackPanel(Control control)
        {
            var _result = new StackPanel
            {
                Orientation = control.Orientation.ToWindowsControlsOrientation(),
                Background = PreMi1903 ? null : new SolidColorBrush(Color.FromRgb(245, 245, 245))
            };
            if (!string.IsNullOrEmpty(control.Caption))
            {
                _result.Children.Add(new TextBlock { Text = control.Caption, Margin = new Thickness(5, 0, 5, 5) });
            }
            return _result;
        }
        /// <summary>
        /// Puts command data from the description onto a command control. In modify mode, nothing
        /// changes unless the description has both a non-zero CommandId and non-empty
        /// CallingParameters.
        /// </summary>
        private void ModifyCommandControl(ICommandControl miCtrl, Control control, bool isModify = false)
        {
            if (isModify == true)
            {
                if ((control.CommandId == 0) || (string.IsNullOrEmpty(control.CallingParameters)))
                {
                    return;
                }
            }
            // The key gesture is set first and stays even when a numeric Calling ends the method
            // early below.
            if (!string.IsNullOrEmpty(control.KeyGesture))
            {
                miCtrl.KeyGesture = control.KeyGesture;
            }
            // Only a positive CommandId is applied, so zero or a negative value leaves the
            // control's current id as it is.
            if (control.CommandId > 0)
            {
                miCtrl.CommandId = control.CommandId;
            }
            if (!string.IsNullOrEmpty(control.Calling))
            {
                // Trimming writes back into the description, so later readers of control.Calling
                // also see the trimmed text.
                control.Calling = control.Calling.Trim();
                // A numeric Calling is taken as a command id and replaces any CommandId set above.
                // For example, " 102 " sets CommandId to 102, and no Command or CommandParameter
                // is set.
                if (int.TryParse(control.Calling, out int id))
                {
                    miCtrl.CommandId = id;
                    return;
                }
                var strCommand = control.Calling;
                if (!string.IsNullOrEmpty(control.CallingParameters))
                {
                    // Parameters are appended in parentheses, e.g. Calling "Zoom" with
                    // CallingParameters "2" gives "Zoom(2)". The same string is both passed to
                    // GetDelegateCommand and stored as CommandParameter.
                    strCommand = strCommand + "(" + control.CallingParameters + ")";
                }
                miCtrl.Command = GetDelegateCommand(control, strCommand);
                miCtrl.CommandParameter = strCommand;
            }
            else if (!string.IsNullOrEmpty(control.RunCommand))
            {
                // When there is no Calling, RunCommand is used with the prefix "RunCommand:" so it
                // can be told apart from a Calling string.
                var strCommand = "RunCommand:" + control.RunCommand;
                miCtrl.Command = GetDelegateCommand(control, strCommand);
                miCtrl.CommandParameter = strCommand;
            }
            else if (string.IsNullOrEmpty(control.Calling) && string.IsNullOrEmpty(control.RunCommand))
            {
                // With neither Calling nor RunCommand, a command is still built, with a null
                // string and no CommandParameter.
                miCtrl.Command = GetDelegateCommand(control, null);
            }
        }
        #endregion
    }
}
