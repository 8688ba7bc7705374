/*
 * Wraps a ribbon control's underlying Control record as an editable view model for a property
 * grid: each property reads from XmlAsControl, and its setter writes back and raises change
 * notifications. Icons are resolved lazily and cached, either from a resource DLL through a
 * ResourceReader or from image files relative to the current directory, with bundled pack images
 * as fallback. Changing IconDLL clears every cached reader, key list, full path and bitmap so the
 * next read rebuilds them from the new DLL. Setting one icon size's name can also fill in the
 * other size by swapping "16" and "32" in the name.
 */
namespace CynoDor.RibbonDesigner
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Drawing.Design;
	using System.IO;
	using System.Linq.Expressions;
	using System.Windows.Media.Imaging;
    using Gis.MapInfo64;
    using Gis.MapInfo64.Contracts;
    using Gis.MapInfo64.Ribbon;
    using Gis.MapInfo64.Serializer;
    using SharedUI.ViewModel;

	// ReSharper disable ExplicitCallerInfoArgument
	public abstract class MiUiImageVI : MiUiChildVI
	{
		/// <summary>
		/// Built on first use from IconDllFullName; the IconDLL setter clears it back to null.
		/// </summary>
		ResourceReader _iconResourceReader;
		/// <summary>
		/// Resource keys of the icon DLL; null while there is no reader.
		/// </summary>
		List<string> _resourceKeys;
		/// <summary>
		/// Cached bitmaps; null means the next getter call resolves the image again.
		/// </summary>
		BitmapImage _smallIcon;
		BitmapImage _largeIcon;
		/// <summary>
		/// Cached result of GetFullName; an empty string counts as cached, so a DLL that is not
		/// found is not searched for again.
		/// </summary>
		string _iconDllFullName;

		public MiUiImageVI(Control xml, System.Windows.Window mainWindow, TreeViewItemViewModel parentVI, MiUiGroupVI groupVI)
			: base (xml, mainWindow, parentVI, groupVI)
		{
			// Registers the category, display name and description resource texts for each grid
			// property, keyed by the property expression.
			SetPropertyDescription(() => Enabled,
				TextResources.XmlResource.CategoryAppearance,
				TextResources.XmlResource.EnabledName,
				TextResources.XmlResource.EnabledDesc);
			SetPropertyDescription(() => SmallIconName,
				TextResources.XmlResource.CategoryIcon,
				TextResources.XmlResource.SmallIconName,
				TextResources.XmlResource.SmallIconDesc);
			SetPropertyDescription(() => LargeIconName,
				TextResources.XmlResource.CategoryIcon,
				TextResources.XmlResource.LargeIconName,
				TextResources.XmlResource.LargeIconDesc);
			SetPropertyDescription(() => IconDLL,
				TextResources.XmlResource.CategoryIcon,
				TextResources.XmlResource.IconDLLName,
				TextResources.XmlResource.IconDLLDesc);
			SetPropertyDescription(() => IsLarge,
				TextResources.XmlResource.CategoryIcon,
				TextResources.XmlResource.IsLargeName,
				TextResources.XmlResource.IsLargeDesc);
			SetPropertyDescription(() => ToolTipDescription,
				TextResources.XmlResource.CategoryCommon,
				TextResources.XmlResource.ToolTipDescriptionName,
				TextResources.XmlResource.ToolTipDescriptionDesc);
			SetPropertyDescription(() => ToolTipText,
				TextResources.XmlResource.CategoryCommon,
				TextResources.XmlResource.ToolTipTextName,
				TextResources.XmlResource.ToolTipTextDesc);
			SetPropertyDescription(() => ToolTipDisabledText,
				TextResources.XmlResource.CategoryCommon,
				TextResources.XmlResource.ToolTipDisabledTextName,
				TextResources.XmlResource.ToolTipDisabledTextDesc);
			SetPropertyDescription(() => HelpId,
				TextResources.XmlResource.CategoryCommon,
				TextResources.XmlResource.HelpIdName,
				TextResources.XmlResource.HelpIdDesc);
		}

		/// <summary>
		/// The ?? only caches a non-null reader, so if no reader can be made, every access tries
		/// again.
		/// </summary>
		public ResourceReader IconResourceReader { get { return _iconResourceReader ?? (_iconResourceReader = ViewHelper.GetResourceReader(IconDllFullName)); } }
		/// <summary>
		/// Stays null when there is no reader, and is then recomputed on each access.
		/// </summary>
		public List<string> ResourceKeys { get { return _resourceKeys ?? (_resourceKeys = IconResourceReader?.GetResourceKeys()); } }

		#region IconViewModelProperties

		[Browsable(true)]
		[ReadOnly(false)]
		[System.ComponentModel.Category("x")]
		[DisplayName("x")]
		[Description("x")]
		[Editor(typeof(BoolTypeEditor), typeof(UITypeEditor))]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool Enabled
		{
			// An unset Enabled attribute reads as enabled.
			get { return XmlAsControl.Enabled ?? true; }
			set
			{
				// Comparing the nullable with a bool means an unset value (null) never equals the
				// new value, so the first assignment always writes.
				if (XmlAsControl.Enabled == value) return;
				XmlAsControl.Enabled = value;
				RaisePropertyChanged(() => Enabled);
			}
		}

		[Browsable(true)]
		[ReadOnly(false)]
		[Editor(typeof(IconSelectorTypeEditor), typeof(UITypeEditor))]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[System.ComponentModel.Category("x")]
		[DisplayName("x")]
		[Description("x")]
		public string SmallIconName
		{
			get { return XmlAsControl.SmallIconName; }
			set
			{
				if (XmlAsControl.SmallIconName == value)
					return;
				// Without a DLL, the name is a file path and is stored through GetRelativePath;
				// with a DLL, it is a resource key and is stored unchanged.
				XmlAsControl.SmallIconName = IconDLL.IsEmpty() ? GetRelativePath(value, "") : value;
				RaisePropertyChanged(() => SmallIconName);
				// Assigning null clears the cached bitmap and raises SmallIcon and TreeIconSource,
				// so bindings re-run the getter with the new name.
				SmallIcon = null;
				AdaptCorrespondingIcon(value, false);
			}
		}

		[Browsable(true)]
		[ReadOnly(false)]
		[Editor(typeof(IconSelectorTypeEditor), typeof(UITypeEditor))]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[System.ComponentModel.Category("x")]
		[DisplayName("x")]
		[Description("x")]
		public string LargeIconName
		{
			get { return XmlAsControl.LargeIconName; }
			set
			{
				if (XmlAsControl.LargeIconName == value)
					return;
				XmlAsControl.LargeIconName = IconDLL.IsEmpty() ? GetRelativePath(value, "") : value;
				RaisePropertyChanged(() => LargeIconName);
				LargeIcon = null;
				AdaptCorrespondingIcon(value, true);
			}
		}

		[Browsable(true)]
		[ReadOnly(false)]
		[Editor(typeof(FileSelectorTypeEditor), typeof(UITypeEditor))]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		[System.ComponentModel.Category("x")]
		[DisplayName("x")]
		[Description("x")]
		public string IconDLL
		{
			get { return XmlAsControl.IconDll; }
			set
			{
				if (XmlAsControl.IconDll == value)
					return;
				// The DLL must be located by GetFullName and accepted by ResourceReader.CheckFile;
				// otherwise an exception naming the file is thrown and nothing changes.
				if (!ResourceReader.CheckFile(GetFullName(value)))
					throw new Exception(string.Format(TextResources.UiResource.IconChooserErrorDLL, Path.GetFileName(value).Highlight()));
				// Only the bare file name is kept, for example "sub\Icons.dll" is stored as
				// "Icons"; GetFullName adds ".dll" back and searches for it.
				XmlAsControl.IconDll = Path.GetFileNameWithoutExtension(GetRelativePath(value, ".dll"));
				RaisePropertyChanged(() => IconDLL);
				// The caches are cleared before the notifications below, so TreeIconSource and
				// IconDllFullName are recomputed against the new DLL.
				LargeIcon = null;
				SmallIcon = null;
				_iconResourceReader = null;
				_resourceKeys = null;
				_iconDllFullName = null;
				RaisePropertyChanged(() => TreeIconSource);
				RaisePropertyChanged(() => IconDLL);
				RaisePropertyChanged(() => IconDllFullName);
			}
		}

		[Browsable(true)]
		[ReadOnly(false)]
		[System.ComponentModel.Category("x")]
		[DisplayName("x")]
		[Description("x")]
		[Editor(typeof(BoolTypeEditor), typeof(UITypeEditor))]
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public virtual bool IsLarge
		{
			get { return XmlAsControl.IsLarge ?? false; }
			set
			{
				if (XmlAsControl.IsLarge == value)
					return;
				// A non-empty message from RaisePropertyChanging vetoes the change and is thrown
				// as the error.
				var message = RaisePropertyChanging(() => IsLarge, value);
				if (string.IsNullOrEmpty(message))
				{
					// The Xml record is flagged with StructurePropertiesChange around the write.
					Xml.ChangingState.Add(ChangeState.StructurePropertiesChange);
					XmlAsControl.IsLarge = value;
					RaisePropertyChanged(() => IsLarge);
					Xml.ChangingState.Add(ChangeState.StructurePropertiesChange);
				}
				else
				{
					throw new Exception(message);
				}
			}
		}

		[Browsable(true)]
		[ReadOnly(false)]
		[System.ComponentModel.Category("x")]
		[DisplayName("x")]
		[Description("x")]
		public string ToolTipDescription
		{
			get { return XmlAsControl.ToolTipDescription; }
			set
			{
				XmlAsControl.ToolTipDescription = value;
				RaisePropertyChanged(() => ToolTipDescription);
			}
		}

		[Browsable(true)]
		[ReadOnly(false)]
		[System.ComponentModel.Category("x")]
		[DisplayName("x")]
		[Description("x")]
		public string ToolTipText
		{
			get { return XmlAsControl.ToolTipText; }
			set
			{
				XmlAsControl.ToolTipText = value;
				RaisePropertyChanged(() => ToolTipText);
			}
		}

		[Browsable(true)]
		[ReadOnly(false)]
		[System.ComponentModel.Category("x")]
		[DisplayName("x")]
		[Description("x")]
		public string ToolTipDisabledText
		{
			get { return XmlAsControl.ToolTipDisabledText; }
			set
			{
				XmlAsControl.ToolTipDisabledText = value;
				RaisePropertyChanged(() => ToolTipDisabledText);
			}
		}

		[Browsable(true)]
		[ReadOnly(false)]
		[System.ComponentModel.Category("x")]
		[DisplayName("x")]
		[Description("x")]
		public int? HelpId
		{
			// A HelpId of 0 is shown as empty, and empty is written back as 0, so 0 and unset
			// cannot be told apart.
			get { return XmlAsControl.HelpId == default(int) ? (int?)null : XmlAsControl.HelpId; }
			set
			{
				XmlAsControl.HelpId = value ?? 0;
				RaisePropertyChanged(() => HelpId);
			}
		}

		[Browsable(false)]
		public BitmapImage SmallIcon
		{
			get
			{
				// Resolution order is the DLL resource when both DLL and name are set, then the
				// image file when there is no DLL, then the bundled button image for Button
				// controls, else the generic default. For example, with no DLL and a missing file,
				// a Button gets ribbonbutton_16x16.png.
				try
				{
					if (_smallIcon == null)
					{
						if (IconDLL.IsNotEmpty() && SmallIconName.IsNotEmpty())
							_smallIcon = IconResourceReader.GetIcon(SmallIconName);
						if (_smallIcon == null && IconDLL.IsEmpty() && SmallIconName.IsNotEmpty())
							_smallIcon = GetBitmapFromFile(SmallIconName);
						if (_smallIcon == null && Type == Control.TypeEnum.Button)
							_smallIcon = new BitmapImage(new Uri("pack://application:,,,/RibbonDesigner;component/View/Images/ribbonbutton_16x16.png", UriKind.RelativeOrAbsolute));
						else if (_smallIcon == null)
							_smallIcon = new BitmapImage(new Uri("pack://application:,,,/RibbonDesigner;component/View/Images/Default_16.png", UriKind.RelativeOrAbsolute));
					}
					return _smallIcon;
				}
				catch
				{
					// Any failure is logged with the icon and DLL names, and a default image is
					// returned without caching it, so the next read retries the lookup.
					ViewHelper.Log.Add(string.Format(TextResources.UiResource.ErrorIconNotFound, SmallIconName.Highlight(), IconDLL.Highlight()));
					return new BitmapImage(new Uri("pack://application:,,,/RibbonDesigner;component/View/Images/Default_16.png", UriKind.RelativeOrAbsolute));
				}
			}
			protected set
			{
				// Only raises notifications when the value differs or the cache is empty;
				// assigning null always clears the cache.
				if (_smallIcon == null || (_smallIcon != null && !_smallIcon.Equals(value)))
				{
					_smallIcon = value;
					RaisePropertyChanged(() => SmallIcon);
					RaisePropertyChanged(() => TreeIconSource);
				}
			}
		}

		[Browsable(false)]
		public BitmapImage LargeIcon
		{
			get
			{
				try
				{
					// Same resolution order as SmallIcon, using the 32-pixel fallbacks.
					if (_largeIcon == null)
					{
						if (IconDLL.IsNotEmpty() && LargeIconName.IsNotEmpty())
							_largeIcon = IconResourceReader.GetIcon(LargeIconName);
						if (_largeIcon == null && IconDLL.IsEmpty() && LargeIconName.IsNotEmpty())
							_largeIcon = GetBitmapFromFile(LargeIconName);
						if (_largeIcon == null && Type == Control.TypeEnum.Button)
							_largeIcon = new BitmapImage(new Uri("pack://application:,,,/RibbonDesigner;component/View/Images/ribbonbutton_32x32.png", UriKind.RelativeOrAbsolute));
						else if (_largeIcon == null)
							_largeIcon = new BitmapImage(new Uri("pack://application:,,,/RibbonDesigner;component/View/Images/Default_32.png", UriKind.RelativeOrAbsolute));
					}
					return _largeIcon;
				}
				catch
				{
					// Logged and answered with an uncached 32-pixel default, as in SmallIcon.
					ViewHelper.Log.Add(string.Format(TextResources.UiResource.ErrorIconNotFound, LargeIconName.Highlight(), IconDLL.Highlight()));
					return new BitmapImage(new Uri("pack://application:,,,/RibbonDesigner;component/View/Images/Default_32.png", UriKind.RelativeOrAbsolute));
				}
			}
			protected set
			{
				if (_largeIcon == null || (_largeIcon != null && !_largeIcon.Equals(value)))
				{
					_largeIcon = value;
					RaisePropertyChanged(() => LargeIcon);
					RaisePropertyChanged(() => TreeIconSource);
				}
			}
		}

		/// <summary>
		/// Resolved from the stored bare DLL name on first use.
		/// </summary>
		public string IconDllFullName { get { return _iconDllFullName ?? (_iconDllFullName = GetFullName(IconDLL)); } }

		/// <summary>
		/// Appends ".dll" if missing and searches the MapInfo directory for names containing
		/// "MapInfo.StyleResources", otherwise the current directory. Then it falls back to the
		/// name as given, and returns an empty string if neither exists. For example, "Icons"
		/// becomes "&lt;current dir&gt;\Icons.dll"; an absolute path passes through Path.Combine
		/// unchanged.
		/// </summary>
		public static string GetFullName(string file)
		{
			if (file.IsEmpty())
				return string.Empty;
			var filename = file;
			if (!filename.EndsWith(".dll"))
				filename += ".dll";
			var initialDirectory = filename.ContainsIC("MapInfo.StyleResources")
				? MapInfoGis.GetMapInfoDirectory() : Directory.GetCurrentDirectory();
			var newFilename = filename;
			if (initialDirectory.IsNotEmpty())
				newFilename = Path.Combine(initialDirectory, filename);
			var newFile = new FileInfo(newFilename);
			if (newFile.Exists)
			{
				file = newFile.FullName;
			}
			else
			{
				newFile = new FileInfo(filename);
				file = newFile.Exists ? newFile.FullName : string.Empty;
			}
			return file;
		}

		/// <summary>
		/// Picks the start directory of a file dialog for the given property. Any exception yields
		/// an empty string.
		/// </summary>
		public override string GetFileEditorInitialDirectory(string propertyName)
		{
			try
			{
				if (propertyName == GetPropertyName(() => SmallIconName) & SmallIconName.IsNotEmpty())
					return Path.GetDirectoryName(GetFullFilename(SmallIconName, ""));
				if (propertyName == GetPropertyName(() => LargeIconName) & LargeIconName.IsNotEmpty())
					return Path.GetDirectoryName(GetFullFilename(LargeIconName, ""));
				if (propertyName == GetPropertyName(() => IconDLL) & IconDLL.IsNotEmpty())
					return Path.GetDirectoryName(IconDllFullName);
				// With no DLL chosen yet, the dialog opens in the MapInfo directory.
				if (propertyName == GetPropertyName(() => IconDLL) & IconDLL.IsEmpty())
					return MapInfoGis.GetMapInfoDirectory();
				
				return GetIconsDirectory();
			}
			catch
			{
				return string.Empty;
			}
		}

		// ReSharper disable once MemberCanBePrivate.Global
		public static string GetIconsDirectory()
		{
			return Path.Combine(Directory.GetCurrentDirectory(), "Icons");
		}

		public override string GetFileEditorFilter(string propertyName)
		{
			// Filters use the "description|patterns" pairs of standard file dialogs.
			if (propertyName == GetPropertyName(() => SmallIconName) || propertyName == GetPropertyName(() => LargeIconName))
				return $"{TextResources.UiResource.FilterImageFiles}|*.png; *.jpg; *.ico; *.gif; " +
					"|" + TextResources.UiResource.FilterAllFiles + "|*.*";
			if (propertyName == GetPropertyName(() => IconDLL))
				return $"{TextResources.UiResource.FilterResourceFiles}|*.dll";
			return base.GetFileEditorFilter(propertyName);
		}
		
		public string GetTitleAddition(string propertyName)
		{
			switch(propertyName)
			{
				case nameof(SmallIconName):
					return TextResources.XmlResource.SmallIconName;
				case nameof(LargeIconName):
					return TextResources.XmlResource.LargeIconName;
				default:
					return string.Empty;
			}
		}

		/// <summary>
		/// For a large name containing "32", it derives the small name by replacing every "32" with
		/// "16", and the reverse for a small name containing "16". For example, "Open_32.png" gives
		/// "Open_16.png". The derived name is applied if it is a key in the DLL, or, without a DLL,
		/// if the file exists under the current directory.
		/// </summary>
		void AdaptCorrespondingIcon(string iconName, bool isLarge)
		{
			// GetIconName joins this directory and the name without a separator, so names relative
			// to it begin with a separator, which is stripped before storing.
			var directory = Directory.GetCurrentDirectory();
			if (iconName.IsNotEmpty() && iconName.Contains("32") & isLarge)
			{
				var correspondingIconname = iconName.Replace("32", "16");
				if (ResourceKeys != null && ResourceKeys.Contains(correspondingIconname))
					SmallIconName = correspondingIconname;
				if (string.IsNullOrWhiteSpace(IconDLL) && File.Exists(GetIconName(correspondingIconname, directory)))
				{
					while (correspondingIconname.StartsWith($"{Path.DirectorySeparatorChar}"))
						correspondingIconname = correspondingIconname.Substring($"{Path.DirectorySeparatorChar}".Length);
					if (SmallIconName != correspondingIconname)
						SmallIconName = correspondingIconname;
				}
			}
			if (iconName.IsNotEmpty() && iconName.Contains("16") && !isLarge)
			{
				var correspondingIconname = iconName.Replace("16", "32");
				if (ResourceKeys != null && ResourceKeys.Contains(correspondingIconname))
					LargeIconName = correspondingIconname;
				if (string.IsNullOrWhiteSpace(IconDLL) && File.Exists(GetIconName(correspondingIconname, directory)))
				{
					while (correspondingIconname.StartsWith($"{Path.DirectorySeparatorChar}"))
						correspondingIconname = correspondingIconname.Substring($"{Path.DirectorySeparatorChar}".Length);
					if (LargeIconName != correspondingIconname)
						LargeIconName = correspondingIconname;
				}
			}
		}

		/// <summary>
		/// Plain names are appended directly to the directory; names containing ".." are combined
		/// and normalised with Path.GetFullPath.
		/// </summary>
		string GetIconName(string correspondingIconname, string xmlResourcePath)
		{
			if (!correspondingIconname.Contains(".."))
				return xmlResourcePath + correspondingIconname;
			return Path.GetFullPath(Path.Combine(xmlResourcePath, correspondingIconname));
		}

		/// <summary>
		/// Looks for the file in the current directory, then in its parent, and returns null if it
		/// is absent or cannot be read.
		/// </summary>
		BitmapImage GetBitmapFromFile(string filename)
		{
			try
			{
				if (filename.IsEmpty()) return null;
				var path = Directory.GetCurrentDirectory();
				var file = Path.Combine(path, filename);
				if (!File.Exists(file)) file = Path.Combine(Directory.GetParent(path).FullName, filename);
				if (!File.Exists(file)) return null;
				using var fileStream = new FileStream(file, FileMode.Open, FileAccess.Read);
				var image = new BitmapImage();
				image.BeginInit();
				// OnLoad reads the whole image during EndInit, so the bitmap stays usable after
				// the using block disposes the stream.
				image.CacheOption = BitmapCacheOption.OnLoad;
				image.StreamSource = fileStream;
				image.EndInit();
				return image;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// ShouldSerialize and Reset methods follow the property grid convention: ShouldSerialize
		/// reports a non-default value and Reset restores the value it treats as default. Enabled
		/// counts as default when true, and HelpId when 0.
		/// </summary>
		bool ShouldSerializeEnabled() { return XmlAsControl.Enabled != true; }
		void ResetEnabled() { XmlAsControl.Enabled = true; }
		/// <summary>
		/// IsLarge reports any value other than true as non-default, and Reset writes true.
		/// </summary>
		bool ShouldSerializeIsLarge() { return XmlAsControl.IsLarge != true; }
		void ResetIsLarge() { XmlAsControl.IsLarge = true; }
		bool ShouldSerializeHelpId() { return XmlAsControl.HelpId != default(int); }
		void ResetHelpId() { XmlAsControl.HelpId = 0; }
		
		#endregion
	}
}
