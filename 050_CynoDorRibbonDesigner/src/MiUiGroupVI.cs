namespace CynoDor.RibbonDesigner
{
	using System.ComponentModel;
	using System.Linq;
	using Gis.MapInfo64.Contracts;
	using Gis.MapInfo64.Serializer;
	using SharedUI.ViewModel;

	/// <summary>
	/// Root of one part of the ribbon file (the ribbon bar); knows the selected item and whether
	/// anything changed since the file was opened or saved.
	/// </summary>
	public abstract class MiUiGroupVI : MiUiBaseVI, IMiUiParentVI
	{
		bool _isChanged;
		MiUiBaseVI _selectedVI;

		protected MiUiGroupVI(IMiXml xml, System.Windows.Window mainWindow)
			: base(xml, mainWindow, null, null)
		{
		}

		[Browsable(false)]
		public abstract RibbonChildCollection Children { get; }

		public abstract bool CanDrop(MiUiChildVI newChild);

		public abstract MiUiBaseVI AddChild(int newIndex);

		[Browsable(false)]
		public bool IsChanged
		{
			get { return _isChanged; }
			set
			{
				if (_isChanged == value) return;
				_isChanged = value;
				RaisePropertyChanged(nameof(IsChanged));
			}
		}

		[Browsable(false)]
		public MiUiBaseVI SelectedVI
		{
			get { return _selectedVI; }
			private set
			{
				if (_selectedVI == value) return;
				_selectedVI = value;
				RaisePropertyChanged(nameof(SelectedVI));
			}
		}

		/// <summary>
		/// Selects the item in the tree (its parents expanded) and makes it the selected item.
		/// </summary>
		public void SetSelectedVI(MiUiBaseVI vi)
		{
			if (vi == null) return;
			for (var parent = vi.Parent; parent != null; parent = parent.Parent)
				parent.IsExpanded = true;
			vi.IsSelected = true;
			SelectedVI = vi;
		}

		protected override void MiUiBaseVI_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == nameof(IsChanged) || e.PropertyName == nameof(SelectedVI)) return;
			base.MiUiBaseVI_PropertyChanged(sender, e);
		}

		/// <summary>
		/// The view item for one XML entry: tab, group, or by control type.
		/// </summary>
		public static MiUiChildVI CreateVI(IMiXml xml, TreeViewItemViewModel parentVI, MiUiGroupVI groupVI)
		{
			var window = groupVI?.MainWindow;
			MiUiChildVI vi;
			if (xml is Tab tab)
				vi = new MiRibbonTabVI(tab, window, parentVI, groupVI);
			else if (xml is Group group)
				vi = new MiRibbonGroupVi(group, window, parentVI, groupVI);
			else
			{
				var control = (Control)xml;
				switch (control.Type)
				{
					case Control.TypeEnum.DropDownButton:
					case Control.TypeEnum.SplitButton:
					case Control.TypeEnum.GalleryControl:
						vi = new MiRibbonImageContainerVi(control, window, parentVI, groupVI);
						break;
					case Control.TypeEnum.DropDownMenuGroup:
					case Control.TypeEnum.GalleryGroup:
					case Control.TypeEnum.RibbonButtonPanel:
					case Control.TypeEnum.StackPanel:
					case Control.TypeEnum.WrapPanel:
					case Control.TypeEnum.ComboBox:
					case Control.TypeEnum.OverlayControlGroup:
						vi = new MiUiContainerVI(control, window, parentVI, groupVI);
						break;
					case Control.TypeEnum.RibbonSeparator:
					case Control.TypeEnum.MenuItemSeparator:
					case Control.TypeEnum.ContextMenuSeparator:
					case Control.TypeEnum.TextBlock:
						vi = new MiUiDummyVI(control, window, parentVI, groupVI);
						break;
					default:
						// A control of another type that holds controls is shown as a container.
						vi = control.Controls?.Any() == true
							? new MiUiContainerVI(control, window, parentVI, groupVI)
							: new MiUiCommandVI(control, window, parentVI, groupVI);
						break;
				}
			}
			if (groupVI != null)
				vi.ResetSelectedVI += groupVI.SetSelectedVI;
			return vi;
		}
	}

	/// <summary>
	/// The ribbon bar: the tabs of the ribbon file.
	/// </summary>
	public class MiRibbonBarVI : MiUiGroupVI
	{
		readonly RibbonChildCollection _children;

		public MiRibbonBarVI(Ribbon xml, System.Windows.Window mainWindow)
			: base(xml, mainWindow)
		{
			_children = new RibbonChildCollection(this, xml.Tabs, this);
			// Setting up the items (parents, sizes) is no change by the user.
			IsChanged = false;
		}

		public override RibbonChildCollection Children => _children;

		public override string TypeAsString => "RibbonBar";

		public override string NodeInfo => "Ribbon";

		public override bool CanDrop(MiUiChildVI newChild) => newChild is MiRibbonTabVI;

		public override MiUiBaseVI AddChild(int newIndex) => Children.AddNew(new Tab { Name = Children.GetUniqueName("Tab"), Caption = "Tab", Groups = new System.Collections.Generic.List<Group>() }, newIndex);
	}
}

namespace CynoDor.RibbonDesigner.ViewModel.ControlModels
{
	using System.Collections.Generic;
	using Gis.MapInfo64.Serializer;

	/// <summary>
	/// What a ribbon file shows in the tree: its ribbon bar.
	/// </summary>
	public class MiUiVI
	{
		public MiUiVI(Ribbon ribbon, System.Windows.Window mainWindow)
		{
			RibbonBarVI = new MiRibbonBarVI(ribbon, mainWindow);
		}

		public MiRibbonBarVI RibbonBarVI { get; }

		/// <summary>
		/// The tree's top nodes.
		/// </summary>
		public IEnumerable<MiUiGroupVI> Groups => new MiUiGroupVI[] { RibbonBarVI };
	}
}
