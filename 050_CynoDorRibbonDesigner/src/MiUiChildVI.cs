namespace CynoDor.RibbonDesigner
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Collections.ObjectModel;
	using System.ComponentModel;
	using System.Linq;
	using Gis.MapInfo64.Contracts;
	using Gis.MapInfo64.Serializer;
	using SharedUI.ViewModel;

	/// <summary>
	/// A view item below a parent (tab, group, control).
	/// </summary>
	public class MiUiChildVI : MiUiBaseVI, INotifyButtonClick
	{
		IMiUiParentVI _uiParent;

		public MiUiChildVI(IMiXml xml, System.Windows.Window mainWindow, TreeViewItemViewModel parentVI, MiUiGroupVI groupVI)
			: base(xml, mainWindow, parentVI, groupVI)
		{
		}

		[Browsable(false)]
		public virtual IMiUiParentVI UiParent
		{
			get { return _uiParent; }
			set { _uiParent = value; }
		}

		/// <summary>
		/// Position among the parent's children, set by the collection; a removed item keeps its
		/// last position (so it can be inserted there again).
		/// </summary>
		[Browsable(false)]
		public int Index { get; internal set; } = -1;

		[Browsable(false)]
		public string TypeAsStringWithArticle => Xml is Tab ? "das Register" : Xml is Group ? "die Gruppe" : "das Steuerelement " + TypeAsString;

		public event EventHandler ButtonClick;

		public void RaiseButtonClick(object sender)
		{
			ButtonClick?.Invoke(sender, EventArgs.Empty);
		}
	}

	/// <summary>
	/// Separator or text block: no command, no children.
	/// </summary>
	public class MiUiDummyVI : MiUiChildVI
	{
		public MiUiDummyVI(Control xml, System.Windows.Window mainWindow, TreeViewItemViewModel parentVI, MiUiGroupVI groupVI)
			: base(xml, mainWindow, parentVI, groupVI)
		{
		}
	}

	/// <summary>
	/// A tab of the ribbon bar; its children are groups.
	/// </summary>
	public class MiRibbonTabVI : MiUiChildVI, IMiUiParentVI
	{
		public MiRibbonTabVI(Tab xml, System.Windows.Window mainWindow, TreeViewItemViewModel parentVI, MiUiGroupVI groupVI)
			: base(xml, mainWindow, parentVI, groupVI)
		{
			Children = new RibbonChildCollection(this, xml.Groups, groupVI);
		}

		public new RibbonChildCollection Children { get; }

		public bool CanDrop(MiUiChildVI newChild) => newChild is MiRibbonGroupVi;

		public MiUiBaseVI AddChild(int newIndex) => Children.AddNew(new Group { Name = Children.GetUniqueName("Group"), Caption = "Group", Controls = new List<Control>() }, newIndex);
	}

	/// <summary>
	/// A group of a tab; its children are controls.
	/// </summary>
	public class MiRibbonGroupVi : MiUiChildVI, IMiUiParentVI
	{
		public MiRibbonGroupVi(Group xml, System.Windows.Window mainWindow, TreeViewItemViewModel parentVI, MiUiGroupVI groupVI)
			: base(xml, mainWindow, parentVI, groupVI)
		{
			Children = new RibbonChildCollection(this, xml.Controls, groupVI);
		}

		public new RibbonChildCollection Children { get; }

		public bool CanDrop(MiUiChildVI newChild) => !(newChild is IMiUiParentVI) || newChild is MiUiContainerVI;

		public MiUiBaseVI AddChild(int newIndex) => Children.AddNew(Control.CreateButton(Children.GetUniqueName("Button"), "Button", 0, null), newIndex);
	}

	/// <summary>
	/// A control holding controls (menu group, button panel, stack panel, combo box ...).
	/// </summary>
	public class MiUiContainerVI : MiUiCommandVI, IMiUiParentVI
	{
		public MiUiContainerVI(Control xml, System.Windows.Window mainWindow, TreeViewItemViewModel parentVI, MiUiGroupVI groupVI)
			: base(xml, mainWindow, parentVI, groupVI)
		{
			Children = new RibbonChildCollection(this, xml.Controls, groupVI);
		}

		public new RibbonChildCollection Children { get; }

		public bool CanDrop(MiUiChildVI newChild) => !(newChild is MiRibbonTabVI) && !(newChild is MiRibbonGroupVi) && newChild != this;

		public MiUiBaseVI AddChild(int newIndex) => Children.AddNew(Control.CreateButton(Children.GetUniqueName("Button"), "Button", 0, null), newIndex);
	}

	/// <summary>
	/// A control with image and children (drop-down button, split button, gallery).
	/// </summary>
	public class MiRibbonImageContainerVi : MiUiContainerVI
	{
		public MiRibbonImageContainerVi(Control xml, System.Windows.Window mainWindow, TreeViewItemViewModel parentVI, MiUiGroupVI groupVI)
			: base(xml, mainWindow, parentVI, groupVI)
		{
		}
	}

	/// <summary>
	/// The children of a parent view item. Inserting and removing also changes the parent's XML
	/// list (tabs, groups or controls), so the file saved is what the tree shows.
	/// </summary>
	public class RibbonChildCollection : ObservableCollection<MiUiChildVI>
	{
		readonly IMiUiParentVI _owner;
		readonly IMiXml _ownerXml;
		bool _loading;

		public RibbonChildCollection(IMiUiParentVI owner, IEnumerable xmlChildren, MiUiGroupVI groupVI)
		{
			_owner = owner;
			_ownerXml = (owner as MiUiBaseVI)?.Xml;
			_loading = true;
			foreach (IMiXml xml in xmlChildren ?? new IMiXml[0])
				Add(MiUiGroupVI.CreateVI(xml, owner as TreeViewItemViewModel, groupVI));
			_loading = false;
		}

		IList XmlList(IMiXml child)
		{
			if (child is Tab)
				return _ownerXml.Tabs ?? (_ownerXml.Tabs = new List<Tab>());
			if (child is Group)
				return _ownerXml.Groups ?? (_ownerXml.Groups = new List<Group>());
			return _ownerXml.Controls ?? (_ownerXml.Controls = new List<Control>());
		}

		protected override void InsertItem(int index, MiUiChildVI item)
		{
			base.InsertItem(index, item);
			item.UiParent = _owner;
			Renumber();
			if (_loading)
				return;
			var list = XmlList(item.Xml);
			// Position among the siblings of the same kind before it.
			var xmlIndex = this.Take(index).Count(c => c.Xml.GetType() == item.Xml.GetType());
			list.Insert(Math.Min(xmlIndex, list.Count), item.Xml);
			item.Xml.ParentControlName = _owner is MiUiGroupVI ? null : _ownerXml.Name;
			MarkChanged(item);
		}

		protected override void RemoveItem(int index)
		{
			var item = this[index];
			base.RemoveItem(index);
			Renumber();
			XmlList(item.Xml).Remove(item.Xml);
			MarkChanged(item);
		}

		void Renumber()
		{
			for (var i = 0; i < Count; i++)
				this[i].Index = i;
		}

		void MarkChanged(MiUiChildVI item)
		{
			if (item.UiGroupVI != null)
				item.UiGroupVI.IsChanged = true;
		}

		public string GetUniqueName(string prefix)
		{
			var names = new HashSet<string>(this.Select(c => c.Name ?? ""), StringComparer.OrdinalIgnoreCase);
			var i = Count + 1;
			while (names.Contains(prefix + i))
				i++;
			return prefix + i;
		}

		public MiUiBaseVI AddNew(IMiXml xml, int newIndex)
		{
			var vi = MiUiGroupVI.CreateVI(xml, _owner as TreeViewItemViewModel, (_owner as MiUiBaseVI)?.UiGroupVI ?? _owner as MiUiGroupVI);
			Insert(Math.Max(0, Math.Min(newIndex, Count)), vi);
			return vi;
		}
	}
}
