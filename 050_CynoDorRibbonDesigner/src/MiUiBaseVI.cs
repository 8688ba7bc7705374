namespace CynoDor.RibbonDesigner
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.IO;
	using System.Linq;
	using System.Linq.Expressions;
	using System.Windows.Media.Imaging;
	using Gis.MapInfo64.Contracts;
	using Gis.MapInfo64.Serializer;
	using SharedUI.ViewModel;

	/// <summary>
	/// Base of every view item: one entry of the ribbon XML (tab, group, control) as tree node and
	/// property grid object. Category, display name, description, visibility and read-only state
	/// of each grid row are set at run time (SetPropertyDescription/SetPropertyAppearance); the
	/// attributes in the classes only carry placeholders.
	/// </summary>
	public abstract class MiUiBaseVI : TreeViewItemViewModel
	{
		#region PropertyLayout

		class PropertyLayout
		{
			public string Category = "";
			public string SortedCategory;
			public string DisplayName;
			public string Description = "";
			public bool Browsable = true;
			public bool ReadOnly;
		}

		readonly Dictionary<string, PropertyLayout> _layouts = new Dictionary<string, PropertyLayout>();

		PropertyLayout GetLayout(string propertyName)
		{
			if (!_layouts.TryGetValue(propertyName, out var layout))
				_layouts.Add(propertyName, layout = new PropertyLayout { DisplayName = propertyName });
			return layout;
		}

		#endregion

		protected MiUiBaseVI(IMiXml xml, System.Windows.Window mainWindow, TreeViewItemViewModel parentVI, MiUiGroupVI groupVI)
			: base(parentVI, false)
		{
			Xml = xml;
			MainWindow = mainWindow;
			_uiGroupVI = groupVI;
			PropertyChanged += MiUiBaseVI_PropertyChanged;
			SetPropertyDescription(() => Name, TextResources.XmlResource.CategoryCommon, TextResources.XmlResource.NameName, TextResources.XmlResource.NameDesc);
			SetPropertyDescription(() => Caption, TextResources.XmlResource.CategoryCommon, TextResources.XmlResource.CaptionName, TextResources.XmlResource.CaptionDesc);
			SetPropertyDescription(() => Visible, TextResources.XmlResource.CategoryAppearance, TextResources.XmlResource.VisibleName, TextResources.XmlResource.VisibleDesc);
			SetPropertyDescription(() => Comment, TextResources.XmlResource.CategoryCommon, TextResources.XmlResource.CommentName, TextResources.XmlResource.CommentDesc);
			SetPropertyDescription(() => KeyTip, TextResources.XmlResource.CategoryCommon, TextResources.XmlResource.KeyTipName, TextResources.XmlResource.KeyTipDesc);
			SetPropertyDescription(() => Type, TextResources.XmlResource.CategoryCommon, TextResources.XmlResource.TypeName, TextResources.XmlResource.TypeDesc);
			SetPropertyDescription(() => MaxIndex, TextResources.XmlResource.CategoryAppearance, TextResources.XmlResource.MaxIndexName, TextResources.XmlResource.MaxIndexDesc);
		}

		/// <summary>
		/// Raised with a non-empty Message to veto a change (RaisePropertyChanging).
		/// </summary>
		public event PropertyChanging2EventHandler PropertyChanging2;
		/// <summary>
		/// Raised when the item asks the tree to select it again (after it was re-inserted).
		/// </summary>
		public event ResetSelectedVIHandler ResetSelectedVI;

		[Browsable(false)]
		public IMiXml Xml { get; }
		[Browsable(false)]
		public Control XmlAsControl => Xml as Control;
		[Browsable(false)]
		public System.Windows.Window MainWindow { get; }
		readonly MiUiGroupVI _uiGroupVI;
		/// <summary>
		/// The group (ribbon bar ...) this item belongs to; a group item is its own.
		/// </summary>
		[Browsable(false)]
		public MiUiGroupVI UiGroupVI => _uiGroupVI ?? this as MiUiGroupVI;

		#region Properties

		[Browsable(true), ReadOnly(false), Category("x"), DisplayName("x"), Description("x")]
		public virtual string Name
		{
			get { return Xml.Name; }
			set
			{
				if (Xml.Name == value)
					return;
				ViewHelper.CheckName(value, TextResources.UiResource.ErrorNameInvalid, TextResources.UiResource.ErrorNameEmpty);
				Xml.Name = value;
				RaisePropertyChanged(() => Name);
				RaisePropertyChanged(() => Header);
				RaisePropertyChanged(() => NodeInfo);
			}
		}

		[Browsable(true), ReadOnly(false), Category("x"), DisplayName("x"), Description("x")]
		public string Caption
		{
			get { return Xml.Caption; }
			set
			{
				Xml.Caption = value;
				Xml.ChangingState.Add(ChangeState.Caption);
				RaisePropertyChanged(() => Caption);
				RaisePropertyChanged(() => Header);
			}
		}

		[Browsable(true), ReadOnly(false), Category("x"), DisplayName("x"), Description("x")]
		[Editor(typeof(BoolTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public bool Visible
		{
			// A missing attribute counts as visible.
			get { return Xml.Visible ?? true; }
			set
			{
				Xml.Visible = value;
				Xml.ChangingState.Add(ChangeState.Visibility);
				RaisePropertyChanged(() => Visible);
			}
		}

		[Browsable(true), ReadOnly(false), Category("x"), DisplayName("x"), Description("x")]
		public string Comment
		{
			get { return Xml.Comment; }
			set
			{
				Xml.Comment = value;
				RaisePropertyChanged(() => Comment);
			}
		}

		[Browsable(true), ReadOnly(false), Category("x"), DisplayName("x"), Description("x")]
		public string KeyTip
		{
			get { return Xml.KeyTip; }
			set
			{
				Xml.KeyTip = value;
				RaisePropertyChanged(() => KeyTip);
			}
		}

		[Browsable(true), ReadOnly(false), Category("x"), DisplayName("x"), Description("x")]
		[Editor(typeof(EnumTypeEditor<Control.TypeEnum>), typeof(System.Drawing.Design.UITypeEditor))]
		public Control.TypeEnum Type
		{
			get { return Xml.Type; }
			set
			{
				if (Xml.Type == value)
					return;
				if (!GetRibbonTypesForChange().Contains(value))
					throw new Exception(value.ToString());
				Xml.Type = value;
				Xml.ChangingState.Add(ChangeState.Type);
				RaisePropertyChanged(() => Type);
			}
		}

		[Browsable(true), ReadOnly(false), Category("x"), DisplayName("x"), Description("x")]
		[Editor(typeof(BoolTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public bool MaxIndex
		{
			get { return Xml.MaxIndex ?? false; }
			set
			{
				Xml.MaxIndex = value;
				RaisePropertyChanged(() => MaxIndex);
			}
		}

		[Browsable(false)]
		public virtual string TypeAsString => Xml is Tab ? "Tab" : Xml is Group ? "Group" : Xml is Ribbon ? "Ribbon" : Type.ToString();

		[Browsable(false)]
		public string Application => Xml.Application;

		[Browsable(false)]
		public bool IsMapinfoControl => Xml.IsMapInfoControl;

		/// <summary>
		/// The file being edited is MapInfo's runtime resource (add-in name "MapInfoRT").
		/// </summary>
		[Browsable(false)]
		public bool IsMapInfoRTresource => Ribbon.FileName.IsEqual("MapInfoRT");

		[Browsable(false)]
		public string Header => Caption.IsEmpty() ? Name : Caption;

		[Browsable(false)]
		public virtual string NodeInfo => $"{TypeAsString}: {Name}";

		[Browsable(false)]
		public virtual BitmapImage TreeIconSource => null;

		#endregion

		#region Property grid layout

		public static string GetPropertyName<T>(Expression<Func<T>> property)
		{
			return ((MemberExpression)property.Body).Member.Name;
		}

		public void SetPropertyDescription<T>(Expression<Func<T>> property, string category, string displayName, string description)
		{
			var layout = GetLayout(GetPropertyName(property));
			layout.Category = category;
			layout.DisplayName = displayName;
			layout.Description = description;
		}

		public void SetPropertyAppearance<T>(Expression<Func<T>> property, bool browsable, bool readOnly)
		{
			var layout = GetLayout(GetPropertyName(property));
			layout.Browsable = browsable;
			layout.ReadOnly = readOnly;
		}

		/// <summary>
		/// The grid sorts categories by name; leading tabs (invisible) put them in this order.
		/// </summary>
		public void SetCategoryOrder()
		{
			var order = new List<string>
			{
				TextResources.XmlResource.CategoryCommon, TextResources.XmlResource.CategoryAppearance,
				TextResources.XmlResource.CategoryIcon, TextResources.XmlResource.CategoryCalling,
				TextResources.XmlResource.CategoryRequirements
			};
			foreach (var layout in _layouts.Values)
			{
				var index = order.IndexOf(layout.Category);
				layout.SortedCategory = index < 0 ? layout.Category : new string('\t', order.Count - index) + layout.Category;
			}
		}

		/// <summary>
		/// Sets the appearance of the rows for this item; derived items add their own rows.
		/// </summary>
		public virtual void SetPropertyLayout()
		{
			SetPropertyAppearance(() => Type, GetRibbonTypesForChange().Count > 1, false);
			SetPropertyAppearance(() => MaxIndex, true, false);
			SetPropertyAppearance(() => KeyTip, true, false);
			SetPropertyAppearance(() => Comment, true, false);
			SetCategoryOrder();
		}

		/// <summary>
		/// The rows the property grid shows: the browsable properties with the layout set at run
		/// time. Values are read from and written to this item.
		/// </summary>
		public PropertyDescriptorCollection GetLayoutProperties()
		{
			SetPropertyLayout();
			var result = new List<PropertyDescriptor>();
			foreach (PropertyDescriptor pd in TypeDescriptor.GetProperties(this))
			{
				// Only properties given a description are rows; the tree's own properties are not.
				if (!pd.IsBrowsable || !_layouts.TryGetValue(pd.Name, out var layout) || !layout.Browsable)
					continue;
				result.Add(new LayoutPropertyDescriptor(pd, layout));
			}
			return new PropertyDescriptorCollection(result.ToArray());
		}

		class LayoutPropertyDescriptor : PropertyDescriptor
		{
			readonly PropertyDescriptor _inner;
			readonly PropertyLayout _layout;

			public LayoutPropertyDescriptor(PropertyDescriptor inner, PropertyLayout layout) : base(inner)
			{
				_inner = inner;
				_layout = layout;
			}

			public override string Category => _layout.SortedCategory ?? _layout.Category;
			public override string DisplayName => _layout.DisplayName;
			public override string Description => _layout.Description;
			public override bool IsReadOnly => _layout.ReadOnly || _inner.IsReadOnly;
			public override Type ComponentType => _inner.ComponentType;
			public override Type PropertyType => _inner.PropertyType;
			public override bool CanResetValue(object component) => _inner.CanResetValue(component);
			public override object GetValue(object component) => _inner.GetValue(component);
			public override void ResetValue(object component) => _inner.ResetValue(component);
			public override void SetValue(object component, object value) => _inner.SetValue(component, value);
			public override bool ShouldSerializeValue(object component) => _inner.ShouldSerializeValue(component);
		}

		#endregion

		#region File editor helpers

		public virtual string GetFileEditorInitialDirectory(string propertyName)
		{
			return Directory.GetCurrentDirectory();
		}

		public virtual string GetFileEditorFilter(string propertyName)
		{
			return TextResources.UiResource.FilterAllFiles + "|*.*";
		}

		/// <summary>
		/// A file under the current directory is stored relative to it, beginning with the
		/// separator (for example "\Icons\a_16.png"), and without the extension given.
		/// </summary>
		public static string GetRelativePath(string file, string extension)
		{
			if (file.IsEmpty())
				return file;
			var directory = Directory.GetCurrentDirectory();
			var fullName = Path.IsPathRooted(file) ? Path.GetFullPath(file) : file;
			if (fullName.StartsWith(directory, StringComparison.OrdinalIgnoreCase))
				fullName = fullName.Substring(directory.Length);
			if (extension.IsNotEmpty() && fullName.EndsWith(extension, StringComparison.OrdinalIgnoreCase))
				fullName = fullName.Substring(0, fullName.Length - extension.Length);
			return fullName;
		}

		/// <summary>
		/// Undoes GetRelativePath: adds the extension and the current directory.
		/// </summary>
		public static string GetFullFilename(string file, string extension)
		{
			if (file.IsEmpty())
				return file;
			if (extension.IsNotEmpty() && !file.EndsWith(extension, StringComparison.OrdinalIgnoreCase))
				file += extension;
			if (Path.IsPathRooted(file) && File.Exists(file))
				return Path.GetFullPath(file);
			return Path.GetFullPath(Directory.GetCurrentDirectory() + (file.StartsWith($"{Path.DirectorySeparatorChar}") ? "" : $"{Path.DirectorySeparatorChar}") + file);
		}

		#endregion

		/// <summary>
		/// The types this item may be changed into; by default only its own.
		/// </summary>
		public virtual List<Control.TypeEnum> GetRibbonTypesForChange()
		{
			return new List<Control.TypeEnum> { Type };
		}

		/// <summary>
		/// Asks the PropertyChanging2 handlers; a non-empty answer vetoes the change.
		/// </summary>
		public string RaisePropertyChanging<T>(Expression<Func<T>> property, object newValue)
		{
			var args = new PropertyChanging2EventArgs(GetPropertyName(property), newValue);
			PropertyChanging2?.Invoke(this, args);
			return args.Message;
		}

		public void RaiseResetSelection()
		{
			ResetSelectedVI?.Invoke(this);
		}

		/// <summary>
		/// Every change of a grid property marks the file as changed.
		/// </summary>
		protected virtual void MiUiBaseVI_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == nameof(IsSelected) || e.PropertyName == nameof(IsExpanded) || e.PropertyName == nameof(TreeIconSource))
				return;
			if (UiGroupVI != null)
				UiGroupVI.IsChanged = true;
		}
	}
}
