/*
 * Builds MapInfo ribbon controls from serialized control descriptions, either merging them into
 * controls that already exist or inserting new ones, and wires custom WPF input controls to
 * MapBasic subroutines. AddChildren walks a description tree recursively against a MapInfo control
 * collection, descending into matching groups and inserting, modifying or hiding controls by
 * unique name. GetInsertControl maps each description type to a MapInfo control type; for the
 * custom combo box and text box it builds a WPF panel, hosts it in a toolbar-type control and
 * registers the inner control in WindowsControlList. The click, selection and key handlers later
 * find those controls by name in that list, replace "{value}" tokens in the comma-separated
 * parameters with the control's current value, and call the named MapBasic subroutine.
 * ModifyCommandControl sets a command control's id, command or key gesture from the same
 * description fields.
 */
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
using Serie = CynoDor.Gis.MapInfo64.Serializer.Control;
using Serials = CynoDor.Gis.MapInfo64.Serializer.Controls;

namespace CynoDor.Gis.MapInfo64
{
	public partial class RibbonBuilder
	{
		#region Methods

		#region GetInited

		/// <summary>
		/// Merges the described children into the parent collection, recursing into groups, and
		/// returns 0 when the inputs are null or empty. Because result is overwritten on each pass,
		/// the value returned comes from the last child handled directly or through the
		/// visible-existing path; container children that recurse and continue leave it unchanged.
		/// </summary>
		public int AddChildren(IMapInfoControlCollection miParentCollection, List<Serie> children)
		{
			int result = 0;
			#region First empty Container

			if (miParentCollection != null && children != null && children.Count > 0)
			{
				#region Empty Container

				// When the collection starts with a control group, a plain list of children
				// belongs inside that group rather than beside it, so the whole list is passed
				// down. A DropDownMenuGroup child is exempt because it describes a group of its
				// own.
				if (miParentCollection.FirstOrDefault()?.ControlType == ControlType.ControlTypeControlGroup &&
					children.FirstOrDefault()?.Type != Serie.TypeEnum.DropDownMenuGroup)
				{
					var miParent = miParentCollection.FirstOrDefault();
					if (miParent != null)
						return AddChildren(miParent as IControlGroup, children);
				}

				#endregion Empty Container

				foreach (var child in children)
				{
					#region Container control -  dropdownmenu/ wrap panel

					if (child.Type == Serie.TypeEnum.DropDownMenuGroup)
					{

						// A DropDownMenuGroup child merges into an existing group container only
						// when their names match; with no match it falls through and is inserted
						// as a new control like any other child.
						var container = miParentCollection.FirstOrDefault(q => q.ControlType == MapInfo.Types.ControlType.ControlTypeControlGroup &&
										 q is IMapInfoControlGroupContainer && q.Name == child.Name);

						if (container != null)
						{
							AddChildren(container as IControlGroup, child.Controls);

							continue;
						}
					}

					if (child.Type == Serie.TypeEnum.WrapPanel)
					{
						// A WrapPanel child takes no name into account: its controls go into the
						// first group container in the collection, whatever that group is called.
						var container = miParentCollection.FirstOrDefault(q => q.ControlType == MapInfo.Types.ControlType.ControlTypeControlGroup &&
										 q is IMapInfoControlGroupContainer);

						if (container != null)
						{
							AddChildren(container as IControlGroup, child.Controls);

							continue;
						}
					}

					#endregion Container control -  dropdownmenu/ wrap panel

					if (string.IsNullOrEmpty(child.Application))
						child.Application = AddInName;

					// An unnamed child stops the whole walk and returns 0, so children after it
					// are skipped and the results of earlier children are discarded.
					if (child.UniqueName.IsEmpty())
					{
						return 0; //"Steuerelement muss einen Namen haben"
					}

					// Existing controls are matched by UniqueName, so a second description with
					// the same unique name updates that control instead of inserting a duplicate.
					var miChild = miParentCollection.FirstOrDefault(q => q.Name == child.UniqueName);

					if (miChild == null)
						result = InsertControl(miParentCollection, child);
					else
					{

						// When the existing control is not to be modified, a separator is appended
						// to the child's own list before its children are merged. Those children
						// are merged in turn only when the description is visible; otherwise the
						// existing control is hidden and its subtree is left alone.
						if (child.ModifyExistingControl == false)
							child.Controls?.Add(Serials.GetSeparator(0));
						else
							ModifyControl(miChild, child);


						if (child.Visible == true)
							result = AddChildren(miChild as IControlGroup, child.Controls);
						else
							miChild.Visible = child.Visible;
					}
				}
			}
			#endregion First empty Container

			return result;
		}

		#endregion GetInited

		#region Set

		/// <summary>
		/// Wraps a container's child list in a new generated DropDownMenuGroup when the list is
		/// non-empty and holds no such group yet. For example, [Button A, Button B] becomes
		/// [group(Controls = [A, B])]. A list that already contains a group is left as it is.
		/// </summary>
		private void ModifyContainerButton(IControlGroup miCtrl, Serie control)
		{

			if (control.Controls == null)
			{
				return;
			}
			if (control.Controls.FirstOrDefault(q => q.Type == Serie.TypeEnum.DropDownMenuGroup) == null && control.Controls.Count > 0)
			{
				var dropdownmenugroup = CreateDropDownMenuGroup(control.Controls);


				// Migrate Container with swap control = Container-DropDown-Group
				control.Controls = new List<Serie> { dropdownmenugroup };
			}
		}

		public Serie CreateDropDownMenuGroup(List<Serie> controls)
		{
			// The name is "c" followed by the GUID with its hyphens removed, which gives a unique
			// name that starts with a letter. Index 1 and the empty caption are fixed for every
			// generated group.
			var drop = new Serie
			{
				Type = Serie.TypeEnum.DropDownMenuGroup,
				Name = "c" + Guid.NewGuid().ToString().Replace("-", ""),
				Index = 1,
				Controls = controls,
				Caption = string.Empty,
				Enabled = true,
				Visible = true
			};

			return drop;
		}
		/// <summary>
		/// Inserts one described control at the position computed by GetIndex from the requested
		/// index and the current count, and returns the new MapInfo control. It returns null for
		/// CheckBox, RadioButtonGroup and any unlisted type. Validation checks Name, while every
		/// insert uses UniqueName.
		/// </summary>
		private IMapInfoControl GetInsertControl(IMapInfoControlCollection controls, Serie control)
		{
			var index = GetIndex(control.Index, controls.Count);
			#region Validate
			if (string.IsNullOrEmpty(control.Name))
				throw new Exception($"Steuerelement mit der Beschriftung {control.Caption.Highlight()} vom Typ {control.Type.ToString().Highlight()} hat keinen Namen.");

			#endregion Validate

			switch (control.Type)
			{
				case Serie.TypeEnum.Button:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeButton);

				case Serie.TypeEnum.ComboBox:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeComboBox);

				// CheckBox and RadioButtonGroup create nothing and fall through to the final null
				// return.
				case Serie.TypeEnum.CheckBox:
					break;
				case Serie.TypeEnum.RadioButtonGroup:
					break;

				case Serie.TypeEnum.DropDownMenu:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeMenuButton);

				case Serie.TypeEnum.DropDownMenuGroup:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeControlGroup);

				case Serie.TypeEnum.DockPane:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeLabel);

				case Serie.TypeEnum.ToolFamily:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeDropDownButton);

				case Serie.TypeEnum.ToolFamilyGroup:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeToolGroup);

				case Serie.TypeEnum.ToolButton:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeToolButton);

				case Serie.TypeEnum.Tool:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeToolButton);

				case Serie.TypeEnum.Separator:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeSplitButtonHost);

				case Serie.TypeEnum.StatusText:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeStatusText);

				case Serie.TypeEnum.StatusLabel:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeStatusText);

				case Serie.TypeEnum.StatusProgressBar:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeStatusProgress);

				// The colour picker is inserted without a caption.
				case Serie.TypeEnum.ColorPicker:
					return controls.Insert(index, control.UniqueName, null, ControlType.ControlTypeBackColorPicker);

				case Serie.TypeEnum.DropDownSelect:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeDropDownButton);

				case Serie.TypeEnum.Label:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeLabel);

				case Serie.TypeEnum.ListBox:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeListBox);

				case Serie.TypeEnum.ToolBar:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeToolBar);

				case Serie.TypeEnum.WrapPanel:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeControlGroup);

				case Serie.TypeEnum.OwnCombobox:
					// Outer panel holds the optional caption; the inner horizontal panel holds the
					// combo box and its optional action button. Without a set size the box is 100
					// wide and 26 high.
					var cmbPanel = GetControlStackPanel(control);

					var spCmb = new System.Windows.Controls.StackPanel { Orientation = System.Windows.Controls.Orientation.Horizontal, Margin = new System.Windows.Thickness(5, 0, 5, 0) };
					var cmb = new System.Windows.Controls.ComboBox
					{
						Name = control.UniqueName,
						Width = (control.Width > 0) ? control.Width : 100,
						Height = (control.Height > 0) ? control.Height : 26,
						Margin = new System.Windows.Thickness(0),
					};
					spCmb.Children.Add(cmb);

					if (!string.IsNullOrEmpty(control.Calling))
					{
						// The button's Tag carries the combo's name, subroutine and parameters.
						// ComboBoxButton_Click uses the name to find the combo again in
						// WindowsControlList. With no SmallIconName the button has no content.
						var btnCmb = new Button()
						{
							Tag = new List<String> { cmb.Name, control.Calling, control.CallingParameters },
							Content = !string.IsNullOrEmpty(control.SmallIconName) ? new Image { Source = new System.Windows.Media.Imaging.BitmapImage(GetUri(control.SmallIconName, control.IconDLL)) } : null,
							Margin = new System.Windows.Thickness(0),
							Height = cmb.Height,
							BorderThickness = new System.Windows.Thickness(0),
							Background = System.Windows.Media.Brushes.Transparent
						};
						btnCmb.Click += new System.Windows.RoutedEventHandler(this.ComboBoxButton_Click);
						spCmb.Children.Add(btnCmb);
					}
					cmbPanel.Children.Add(spCmb);
					// Registration here is what lets the button click handlers resolve "{value}"
					// by control name.
					WindowsControlList.Add(cmb);


					// The WPF panel is hosted inside a toolbar-type MapInfo control. The view is
					// converted to a contract and wrapped in NativeHandleContractInsulator so it
					// can be passed through SetContent. Hosting is skipped when the inserted
					// control is not an IRibbonCustomControl.
					IMapInfoControl inCombobox = controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeToolBar);
					(inCombobox as IRibbonCustomControl)?.SetContent(new NativeHandleContractInsulator(FrameworkElementAdapters.ViewToContractAdapter(cmbPanel)));
					if (!string.IsNullOrEmpty(control.Calling))
					{
						// The combo's own Tag holds only the subroutine and parameters, which is a
						// different layout from the button Tag. Every selection change then calls
						// the subroutine.
						cmb.Tag = new List<string> { control.Calling, control.CallingParameters };
						cmb.SelectionChanged += new System.Windows.Controls.SelectionChangedEventHandler(this.ComboBox_SelectionChanged);
					}
					return inCombobox;

				case Serie.TypeEnum.OwnTextbox:
					// With a subroutine set, the text box gives up 24 units for the button. For
					// example, Width 0 falls back to 100, which leaves 76 for the text. The width
					// is reduced even when no icon is given and so no button is added.
					var txtWidth = (control.Width > 0) ? control.Width : 100;

					var txtPanel = GetControlStackPanel(control);

					var spTxt = new System.Windows.Controls.StackPanel { Orientation = System.Windows.Controls.Orientation.Horizontal, Margin = new System.Windows.Thickness(5, 0, 5, 0) };
					var txt = new System.Windows.Controls.TextBox
					{
						Name = control.UniqueName,
						Text = control.Text,
						Width = (!string.IsNullOrEmpty(control.Calling)) ? txtWidth - 24 : txtWidth,
						Margin = new System.Windows.Thickness(0),
					};
					spTxt.Children.Add(txt);

					if (!string.IsNullOrEmpty(control.Calling) && !string.IsNullOrEmpty(control.SmallIconName))
					{
						var btn = new Button()
						{
							Tag = new List<String> { txt.Name, control.Calling, control.CallingParameters },
							Content = new Image { Source = new System.Windows.Media.Imaging.BitmapImage(GetUri(control.SmallIconName, control.IconDLL)) },
							Margin = new System.Windows.Thickness(0),
							Height = txt.Height,
							BorderThickness = new System.Windows.Thickness(0),
							Background = System.Windows.Media.Brushes.Transparent
						};
						btn.Click += new System.Windows.RoutedEventHandler(this.TextBoxButton_Click);
						spTxt.Children.Add(btn);
					}
					txtPanel.Children.Add(spTxt);
					WindowsControlList.Add(txt);

					IMapInfoControl inTxt = controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeToolBar);
					(inTxt as IRibbonCustomControl)?.SetContent(new NativeHandleContractInsulator(FrameworkElementAdapters.ViewToContractAdapter(txtPanel)));

					// When a subroutine is set, pressing Return in the text box calls it, as
					// handled in TxtBox_KeyUp.
					if (!string.IsNullOrEmpty(control.Calling))
					{
						txt.Tag = new List<string> { control.Calling, control.CallingParameters };
						txt.KeyUp += new System.Windows.Input.KeyEventHandler(this.TxtBox_KeyUp);
					}
					return inTxt;

				case Serie.TypeEnum.OwnShortInfo:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeDropDownEditCombo);

				case Serie.TypeEnum.OwnText:
					return controls.Insert(index, control.UniqueName, control.Caption, ControlType.ControlTypeStatusText);

				default:
					break;
			}
			return null;
		}

		#region Callings
		/// <summary>
		/// Reads the name, subroutine and parameters from the button Tag and splits the parameters
		/// on commas. Each "{value}" token is replaced by the text of the named text box. For
		/// example, "a,{value},b" with text "42" gives ["a","42","b"]. If the text box is not
		/// found, the token is dropped rather than passed empty. Null parameters give an empty
		/// argument array, and any exception is written to the console only.
		/// </summary>
		private void TextBoxButton_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				var btn = (Button)sender;
				var txtBoxName = ((List<string>)btn.Tag)[0];
				var call = ((List<string>)btn.Tag)[1];
				var param = ((List<string>)btn.Tag)[2];
				// Update value paramter with Tool Value
				List<string> newParam = new List<string>();
				if (param != null)
				{
					string[] param2 = param.Split(',');

					for (int i = 0; i < param2.Length; i++)
					{
						string item = param2[i];
						if (item.IsEqual("{value}", true))
						{
							var keynew = WindowsControlList.FirstOrDefault(q => q.Name == txtBoxName);
							if (ObjectExtensions.IsNotNull(keynew))
							{
								System.Windows.Controls.TextBox keyValue = (System.Windows.Controls.TextBox)keynew;

								newParam.Add(keyValue?.Text);
							}
						}
						else
						{
							newParam.Add(item);
						}
					}
				}

				MapBasicApplication.CallMapBasicSubroutine(call, newParam.ToArray());
			}
			catch (Exception exc)
			{
				Console.WriteLine(exc);
			}
		}

		/// <summary>
		/// Same flow as TextBoxButton_Click, except "{value}" becomes the combo box's SelectedValue
		/// as a string, which is null when nothing is selected.
		/// </summary>
		private void ComboBoxButton_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				var btn = (Button)sender;
				var cmbBoxName = ((List<string>)btn.Tag)[0];
				var call = ((List<string>)btn.Tag)[1];
				var param = ((List<string>)btn.Tag)[2];
				// Update value paramter with Tool Value
				List<string> newParam = new List<string>();
				if (param != null)
				{
					string[] param2 = param.Split(',');

					for (int i = 0; i < param2.Length; i++)
					{
						string item = param2[i];
						if (item.IsEqual("{value}", true))
						{
							var keynew = WindowsControlList.FirstOrDefault(q => q.Name == cmbBoxName);
							if (ObjectExtensions.IsNotNull(keynew))
							{
								System.Windows.Controls.ComboBox keyValue = (System.Windows.Controls.ComboBox)keynew;

								newParam.Add(keyValue?.SelectedValue?.ToString());
							}
						}
						else
						{
							newParam.Add(item);
						}
					}
				}

				MapBasicApplication.CallMapBasicSubroutine(call, newParam.ToArray());
			}
			catch (Exception exc)
			{
				Console.WriteLine(exc);
			}
		}

		/// <summary>
		/// The outer panel's orientation follows the description, Horizontal or else vertical. The
		/// caption, when present, is shown as a TextBlock above or before the input.
		/// </summary>
		private StackPanel GetControlStackPanel(Serie control)
		{
			var sp = new System.Windows.Controls.StackPanel
			{
				Orientation =
					(control.Orientation == Serie.OrientationEnum.Horizontal) ?
					System.Windows.Controls.Orientation.Horizontal : System.Windows.Controls.Orientation.Vertical
			};

			if (!string.IsNullOrEmpty(control.Caption))
				sp.Children.Add(new System.Windows.Controls.TextBlock { Text = control.Caption, Margin = new System.Windows.Thickness(5, 0, 5, 5) });
			return sp;
		}
		/// <summary>
		/// Tag index 0 is the subroutine and index 1 the parameters. "{value}" is replaced by the
		/// current SelectedValue, and unlike the button handler a null value is still passed as a
		/// slot.
		/// </summary>
		private void ComboBox_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
		{
			try
			{
				var cmbBox = (System.Windows.Controls.ComboBox)sender;
				var call = ((List<string>)cmbBox.Tag)[0];
				var param = ((List<string>)cmbBox.Tag)[1];
				// Update value paramter with Tool Value
				List<string> newParam = new List<string>();
				if (param != null)
				{
					string[] param2 = param.Split(',');

					for (int i = 0; i < param2.Length; i++)
					{
						string item = param2[i];
						newParam.Add(item.IsEqual("{value}", true) ? cmbBox.SelectedValue?.ToString() : item);
					}
				}

				MapBasicApplication.CallMapBasicSubroutine(call, newParam.ToArray());
			}
			catch (Exception exc)
			{
				Console.WriteLine(exc);
			}
		}

		/// <summary>
		/// Only the Return key triggers the call; every other key is ignored. "{value}" is replaced
		/// by the box's current text.
		/// </summary>
		private void TxtBox_KeyUp(object sender, System.Windows.Input.KeyEventArgs e)
		{
			try
			{
				var txtBox = (System.Windows.Controls.TextBox)sender;

				if (e.Key == Key.Return)
				{
					var call = ((List<string>)txtBox.Tag)[0];
					var param = ((List<string>)txtBox.Tag)[1];
					// Update value paramter with Tool Value
					List<string> newParam = new List<string>();
					if (param != null)
					{
						string[] param2 = param.Split(',');

						for (int i = 0; i < param2.Length; i++)
						{
							string item = param2[i];
							newParam.Add(item.IsEqual("{value}", true) ? txtBox.Text : item);
						}
					}

					MapBasicApplication.CallMapBasicSubroutine(call, newParam.ToArray());
				}
			}
			catch (Exception exc)
			{
				Console.WriteLine(exc);
			}
		}

		#endregion Callings

		#endregion GetInited

		#region ModifyInited

		/// <summary>
		/// Applies the key gesture and a positive CommandId first, then chooses the command source
		/// in this order: a numeric Calling becomes the CommandId and replaces any earlier one. A
		/// named Calling becomes a delegate command. Otherwise RunCommand is used, and with neither
		/// set a delegate command gets a null parameter and CommandParameter is left unchanged.
		/// </summary>
		private void ModifyCommandControl(ICommandControl miCtrl, Serie control)
		{
			if (!string.IsNullOrEmpty(control.KeyGesture))
				miCtrl.KeyGesture = control.KeyGesture;

			if (control.CommandId > 0)
				miCtrl.CommandId = control.CommandId;

			if (!string.IsNullOrEmpty(control.Calling))
			{
				if (int.TryParse(control.Calling, out int i))
					miCtrl.CommandId = i;
				else
				{
					// The parameters are appended in parentheses. For example, Calling "DoIt" with
					// parameters "1,2" gives "DoIt(1,2)", which is both passed to
					// GetDelegateCommand and stored as CommandParameter.
					var param = control.Calling;
					if (!string.IsNullOrEmpty(control.CallingParameters))
						param += $"({control.CallingParameters})";

					miCtrl.Command = GetDelegateCommand(control, param);
					miCtrl.CommandParameter = param;
				}
			}
			else if (!string.IsNullOrEmpty(control.RunCommand))
			{
				// The "RunCommand:" prefix marks the parameter as a run command rather than a
				// subroutine call.
				var param = string.Concat("RunCommand:", control.RunCommand);
				miCtrl.Command = GetDelegateCommand(control, param);
				miCtrl.CommandParameter = param;
			}
			else if (string.IsNullOrEmpty(control.Calling) && string.IsNullOrEmpty(control.RunCommand))
			{
				miCtrl.Command = GetDelegateCommand(control, null);
			}
		}
		#endregion ModifyInited
		#endregion Methods
	}
}
