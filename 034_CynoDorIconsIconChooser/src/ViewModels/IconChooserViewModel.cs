/*
 * Builds and serves the tree of selectable icons for an icon-chooser window. Icons come either
 * from image files in the parent of BaseDirectory and its immediate subfolders, or from the
 * resource keys of a DLL opened through ResourceReader. The source list mixes fixed entries with
 * IconDLL attribute values taken from a ribbon XML file. Choosing a source through SelectedIndex
 * sets DllFileName and clears the cached tree and reader, so both rebuild lazily on the next read
 * of Icons. Callers run Prepare with the DLL name and current icon, which builds the tree and
 * preselects the matching node; Init then expands and selects it. Search history is loaded from
 * and saved to application settings.
 */
using System.Windows.Input;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Imaging;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;
using System.Xml.XPath;
using CynoDor.Gis.MapInfo64;
using CynoDor.Gis.MapInfo64.Ribbon;
using CynoDor.Gis.MapInfo64.Serializer;
using CynoDor.Icons.IconChooser.Views;
using CynoDor.SharedUI.Contracts;
using CynoDor.SharedUI.Controls.Treeview;
using CynoDor.SharedUI.Controls.Treeview.ViewModel;
using CynoDor.SharedUI.ViewModel;
using ViewHelper = CynoDor.Icons.IconChooser.Views.ViewHelper;

namespace CynoDor.Icons.IconChooser.ViewModels
{
    public class IconChooserViewModel : ViewModelBase
    {
        #region members

        /// <summary>
        /// Created on first read of LetterNavigator; its TreeViewItems is replaced whenever Icons
        /// gets a new tree.
        /// </summary>
        private TreeviewLetterNavigator<TreeViewItemViewModel> _letterNavigator;
        private string _dllFileName;

        /// <summary>
        /// Cached reader for the current DllFileName; only the SelectedIndex setter resets it to
        /// null, so the next read reopens it.
        /// </summary>
        private ResourceReader _iconResourceReader;

        private TreeViewItem _selectedNode;
        private IconViewModel _selectedVI;
        private ObservableCollection<IconViewModel> _icons;
        private IconType _iconTypeToExclude;

        private string _xmlResourceFileName;

        /// <summary>
        /// Maps each lowercased path key built in GetIcons to its node. Because every distinct
        /// prefix gets one entry, entries sharing leading segments are merged under one branch, and
        /// the same map is used afterwards to find the node to preselect.
        /// </summary>
        private Dictionary<string, IconViewModel> _allNodes;

        private string _titleAddition;

        /// <summary>
        /// Substring markers used in GetIcons to pair variants, e.g. "save_16x16.png" is paired
        /// with "save_32x32.png".
        /// </summary>
        public const string SmallIconSize = "16x16";
        public const string LargeIconSize = "32x32";

        /// <summary>
        /// Filled on the first read of IconSourceTypes and kept thereafter.
        /// </summary>
        private List<string> _iconSourceTypes;
        private string _selectedIconSourceType;
        /// <summary>
        /// Position in IconSourceTypes; the first two positions equal the values of
        /// IconSources.Datei and IconSources.MapInfo.
        /// </summary>
        private int _selectedIndex;

        private LastUsedCollection<LastUsedSearchEntry> _searchHistory;

        #endregion

        #region ctor + properties

        /// <summary>
        /// The window is used only to show and reset the wait cursor; baseDirectory anchors the
        /// file search and the lookup of DLL names.
        /// </summary>
        public IconChooserViewModel(Window win, string baseDirectory)
        {
            Win = win;
            BaseDirectory = baseDirectory;
        }

        private Window Win { get; }

        private string BaseDirectory { get; }

        public TreeviewLetterNavigator<TreeViewItemViewModel> LetterNavigator
        {
            get
            {
                if (_letterNavigator != null)
                {
                    return _letterNavigator;
                }
                // Reading Icons in this initializer can start GetIcons when no tree is cached yet.
                _letterNavigator = new TreeviewLetterNavigator<TreeViewItemViewModel>
                {
                    TreeViewItems = Icons,
                    ItemStartsWithFunction = CheckNode
                };
                return _letterNavigator;
            }
        }

        public string DllFileName
        {
            get { return _dllFileName; }
            // Only raises notifications so that bindings read the dependent properties again;
            // nothing is rebuilt here.
            set
            {
                if (string.Equals(_dllFileName, value, StringComparison.Ordinal))
                {
                    return;
                }
                _dllFileName = value;
                RaisePropertyChanged(nameof(IconResourceReader));
                RaisePropertyChanged(nameof(Icons));
                RaisePropertyChanged(nameof(LetterNavigator));
                RaisePropertyChanged(nameof(SelectedIconUri));
                RaisePropertyChanged(nameof(DllFileName));
            }
        }

        public ResourceReader IconResourceReader
        {
            // GetFullName turns DllFileName into an existing full path, or into an empty string
            // when no such file is found, before the reader is opened; the result is cached until
            // SelectedIndex clears it.
            get { return _iconResourceReader ?? (_iconResourceReader = ViewHelper.GetResourceReader(GetFullName(DllFileName))); }
        }

        public TreeViewItem SelectedNode
        {
            get { return _selectedNode; }
            set
            {
                if (Equals(_selectedNode, value))
                {
                    return;
                }
                _selectedNode = value;
                RaisePropertyChanged(nameof(SelectedNode));
            }
        }

        /// <summary>
        ///     if you want to find the node using the navigator
        /// </summary>
        public IconViewModel SelectedVI
        {
            get { return _selectedVI; }
            set
            {
                if (Equals(_selectedVI, value))
                {
                    return;
                }
                // The navigator is told first; if that call has already set this property to the
                // same value, the re-check below stops the notification and the SelectedIcon
                // update from running twice.
                LetterNavigator.SelectedNode = value;
                if (_selectedVI == value)
                {
                    return;
                }
                _selectedVI = value;
                RaisePropertyChanged(nameof(SelectedVI));
                // SelectedIcon takes the node's Key only when the node carries an image; nodes
                // without one, and any exception while reading the node, leave SelectedIcon empty.
                try
                {
                    if (value?.IconSource != null)
                    {
                        SelectedIcon = value.Key;
                    }
                    else
                    {
                        SelectedIcon = string.Empty;
                    }
                }
                catch
                {
                    SelectedIcon = string.Empty;
                }
            }
        }

        public ObservableCollection<IconViewModel> Icons
        {
            get
            {
                // The custom-DLL entry has no tree of its own, so bindings get null; it is matched
                // by name because its position in IconSourceTypes moves when ribbon DLLs are
                // listed.
                if (SelectedIconSourceType.Contains(IconSources.CustomDLL.ToString()))
                {
                    return null;
                }
                if (_icons != null)
                {
                    return _icons;
                }
                // File mode is chosen when SelectedIndex equals IconSources.Datei; otherwise the
                // keys of the current DLL are used.
                _icons = GetIcons(IconTypeToExclude, SelectedIndex == (int)IconSources.Datei);
                LetterNavigator.TreeViewItems = _icons;
                return _icons;
            }
            // Assigned by Prepare; also hands the new tree to the navigator so letter jumps search
            // the current nodes.
            private set
            {
                if (Equals(_icons, value))
                {
                    return;
                }
                _icons = value;
                LetterNavigator.TreeViewItems = value;
                RaisePropertyChanged(nameof(LetterNavigator));
                RaisePropertyChanged(nameof(Icons));
            }
        }

        public IconType IconTypeToExclude
        {
            get { return _iconTypeToExclude; }
            // Only raises notifications; the cached tree changes only where _icons is cleared or
            // Prepare assigns Icons.
            set
            {
                if (_iconTypeToExclude == value)
                {
                    return;
                }
                _iconTypeToExclude = value;
                RaisePropertyChanged(nameof(Icons));
                RaisePropertyChanged(nameof(LetterNavigator));
                RaisePropertyChanged(nameof(IconTypeToExclude));
            }
        }

        public string XmlResourceFileName
        {
            get { return _xmlResourceFileName; }
            // The ribbon file named here supplies the DLL names listed in IconSourceTypes.
            set
            {
                if (string.Equals(_xmlResourceFileName, value, StringComparison.Ordinal))
                {
                    return;
                }
                _xmlResourceFileName = value;
                RaisePropertyChanged(nameof(IconSourceTypes));
                RaisePropertyChanged(nameof(SelectedIconSourceType));
                RaisePropertyChanged(nameof(Icons));
                RaisePropertyChanged(nameof(LetterNavigator));
                RaisePropertyChanged(nameof(SelectedIconUri));
                RaisePropertyChanged(nameof(ResourcePath));
                RaisePropertyChanged(nameof(XmlResourceFileName));
            }
        }

        /// <summary>
        /// Key of the chosen icon: in file mode a backslash path starting with "\" or "..\", in DLL
        /// mode a slash-separated resource path. Prepare sets it before the tree is built so
        /// GetIcons can preselect it.
        /// </summary>
        public string SelectedIcon { get; set; }

        public TreeViewItemCheckerHandler ItemCompliesFilterFunction
        {
            // Used by the tree filter; only IconViewModel nodes whose Key contains the filter text
            // can match.
            get { return (node, filter) => CheckFilter(node, filter); }
        }

        /// <summary>
        /// A new collection is built on every read.
        /// </summary>
        public ObservableCollection<string> IconSizes => new ObservableCollection<string>
        {
            16.ToString(),
            32.ToString()
        };

        public Dictionary<string, IconViewModel> AllNodes => _allNodes ?? (_allNodes = new Dictionary<string, IconViewModel>());

        public string TitleAddition
        {
            get { return _titleAddition; }
            set
            {
                if (string.Equals(_titleAddition, value, StringComparison.Ordinal))
                {
                    return;
                }
                _titleAddition = value;
                RaisePropertyChanged(nameof(WindowTitle));
                RaisePropertyChanged(nameof(TitleAddition));
            }
        }

        public string WindowTitle
        {
            get
            {
                // With TitleAddition "X" the title reads "<dialog title> (X)"; without it only the
                // plain title is shown.
                if (!TitleAddition.IsEmpty())
                {
                    return $"{CynoDor.SharedUI.Resources.UiResource.IconChooserDialogTitle} ({TitleAddition})";
                }
                return CynoDor.SharedUI.Resources.UiResource.IconChooserDialogTitle;
            }
        }

        public List<string> IconSourceTypes
        {
            get
            {

                // ReSharper disable once UseNullPropagation
                if (_iconSourceTypes == null)
                {
                    // Order of entries: Datei, MapInfo, then the DLLs named in the ribbon file,
                    // then CustomDLL last.
                    _iconSourceTypes = new List<string>
                    {
                        IconSources.Datei.ToString(),
                        IconSources.MapInfo.ToString()
                    };
                    if (XmlResourceFileName.IsNotEmpty())
                    {
                        var xmlSerializer = new XmlSerializer(typeof (CynoDor.Gis.MapInfo64.Serializer.Ribbon));
                        // The ribbon is deserialized, serialized again through ribbon.Serialize
                        // and parsed as XML, so the query below runs over the ribbon's own output.
                        var ribbon = (CynoDor.Gis.MapInfo64.Serializer.Ribbon) xmlSerializer.Deserialize(new StreamReader(XmlResourceFileName));
                        var document = new XmlDocument();
                        document.LoadXml(ribbon.Serialize(""));
                        foreach (var dll in XDocument.Parse(document.InnerXml)
                                                     .XPathSelectElements("*/*")
                                                     .Descendants()
                                                     .Where(e =>
                                                            !string.IsNullOrEmpty(e.Attribute("IconDLL")?.Value) && e.Attribute("IconDLL")?.Value != "MapInfo.StyleResources")
                                                     .Select(e => e.Attribute("IconDLL")?.Value)
                                                     .Distinct()
                                                     .ToList())
                        {
                            // The ".dll" part is removed for display, e.g. "MyIcons.dll" becomes
                            // "MyIcons"; GetFullName adds it back when the file is resolved.
                            _iconSourceTypes.Add(dll.ReplaceWith(".dll", ""));
                        }
                    }
                    _iconSourceTypes.Add(IconSources.CustomDLL.ToString());
                }
                return _iconSourceTypes;
            }
        }

        public string SelectedIconSourceType
        {
            // On first read the type defaults to the entry at SelectedIndex.
            get { return _selectedIconSourceType ?? (_selectedIconSourceType = IconSourceTypes[SelectedIndex]); }
            set
            {
                if (string.Equals(_selectedIconSourceType, value, StringComparison.Ordinal))
                {
                    return;
                }
                _selectedIconSourceType = value;
                RaisePropertyChanged(nameof(Icons));
                RaisePropertyChanged(nameof(LetterNavigator));
                RaisePropertyChanged(nameof(SelectedIconUri));
                RaisePropertyChanged(nameof(SelectedIconSourceType));
            }
        }

        public int SelectedIndex
        {
            get
            {
                // A blank DllFileName always reports the file source and overwrites the stored
                // index.
                if (string.IsNullOrWhiteSpace(DllFileName))
                {
                    _selectedIndex = (int) IconSources.Datei;
                }
                return _selectedIndex;
            }
            set
            {
                _selectedIndex = value;
                // A negative index leaves the current source type as it is.
                if (value >= 0)
                {
                    SelectedIconSourceType = IconSourceTypes[value];
                }
                // Cases test StartsWith on the type name. MapInfo keeps only the style-resources
                // file name without extension, which GetFullName later resolves against the
                // MapInfo directory; Datei clears DllFileName; CustomDLL leaves it alone; any
                // ribbon DLL name is joined to BaseDirectory.
                switch (SelectedIconSourceType)
                {

                    case var s when s.StartsWith(IconSources.MapInfo.ToString()):
                        DllFileName = Path.GetFileNameWithoutExtension(MapInfoGis.GetMapInfoStyleResourcesPath());
                        break;
                    case var s when s.StartsWith(IconSources.Datei.ToString()):
                        DllFileName = null;
                        break;
                    case var s when s.StartsWith(IconSources.CustomDLL.ToString()):
                        break;
                    default:
                        DllFileName = Path.Combine(BaseDirectory, SelectedIconSourceType);
                        break;
                }
                // Both caches are cleared after DllFileName has changed, so the next reads of
                // Icons and IconResourceReader rebuild from the new source.
                _icons = null;
                _iconResourceReader = null;
                RaisePropertyChanged(nameof(SelectedIndex));
                RaisePropertyChanged(nameof(SelectedIconSourceType));
                RaisePropertyChanged(nameof(IconResourceReader));
                RaisePropertyChanged(nameof(Icons));
            }
        }

        private bool CheckFilter(ITreeViewNode node, string filter)
        {
            var vi = node as IconViewModel;
            return vi != null && vi.Key.ContainsIC(filter);
        }

        /// <summary>
        /// Turns a flat list of file paths or resource keys into root nodes with children, one node
        /// per distinct lowercased path prefix, then selects the node matching SelectedIcon or
        /// expands the first root. Lookups and preselection go through AllNodes, which is refilled
        /// on each call.
        /// </summary>
        private ObservableCollection<IconViewModel> GetIcons(IconType iconTypeToExclude, bool isFileIcon)
        {
            var icons = new ObservableCollection<IconViewModel>();
            // IconType.None yields an empty tree without touching the file system or the reader.
            if (iconTypeToExclude == IconType.None)
            {
                return icons;
            }
            var generatedEntry = string.Empty;
            IconViewModel parent = null;
            var keys = new List<string>();
            var baseDir = new DirectoryInfo(BaseDirectory);
            // The full path of BaseDirectory separates files inside it from files found elsewhere
            // under its parent.
            string baseDirName = baseDir.FullName;
            try
            {
                // The wait cursor is reset in the finally block, also when building the tree
                // throws.
                ViewHelper.SetWaitCursor(Win);
                List<string> list;
                if (isFileIcon)
                {
                    list = GetFileIconsList(iconTypeToExclude);
                }
                else
                {
                    list = IconResourceReader.GetResourceKeys();
                    // Resource keys are sorted so that entries sharing a prefix are listed
                    // together; the file list keeps its enumeration order.
                    list.Sort();
                }
                // Cleared so that keys from an earlier build cannot attach new nodes to an old
                // tree.
                AllNodes.Clear();
                if (isFileIcon)
                {
                    generatedEntry = baseDir.Name.ToLower();
                }
                foreach (var listEntry in list)
                {
                    if (isFileIcon)
                    {
                        string listEntryMod;
                        // Example with BaseDirectory C:\App\Icons: "C:\App\Icons\save.png" becomes
                        // "Icons\save.png", while "C:\App\Other\x.png" takes the else branch,
                        // becomes "App\Other\x.png" and is split into "App", "Other", "x.png".
                        if (listEntry.Contains(baseDirName))
                        {
                            listEntryMod = listEntry.Replace(BaseDirectory, baseDir.Name);
                        }
                        else
                        {
                            var parentDir = new DirectoryInfo(baseDir.Parent.FullName);
                            generatedEntry = parentDir.Name.ToLower();
                            listEntryMod = listEntry.Replace(parentDir.FullName, parentDir.Name);
                        }

                        keys = listEntryMod.Split("\\".ToCharArray()).ToList();
                    }
                    else if (!listEntry.Contains(iconTypeToExclude.GetEnumDescription()) &&
                             !listEntry.Contains("48x48") &&
                             !listEntry.Contains("64x64") ||
                             iconTypeToExclude == IconType.None)
                    {
                        // Keys for which the reader returns no icon are skipped entirely.
                        if (IconResourceReader.GetIcon(listEntry) == null)
                        {
                            continue;
                        }
                        keys = listEntry.Split("/".ToCharArray()).ToList();
                    }
                    for (var index = 0; index < keys.Count; index++)
                    {
                        // The first segment is a root node; later segments become children, and
                        // generatedEntry accumulates the lowercased path used as the AllNodes key.
                        if (index == 0)
                        {
                            var key = keys[index];
                            generatedEntry = key.ToLower();
                            if (!AllNodes.ContainsKey(generatedEntry))
                            {
                                var vi = new IconViewModel(null);
                                if (listEntry.Contains(baseDirName) || !isFileIcon)
                                {
                                    vi.Header = key;
                                }
                                else
                                {
                                    // Roots for files outside BaseDirectory are shown as "..\"
                                    // rather than by folder name.
                                    vi.Header = "..\\";
                                }
                                // A path of one segment makes the root itself a selectable icon
                                // with a Key.
                                if (index == keys.Count - 1)
                                {
                                    vi.Key = generatedEntry;
                                    if (isFileIcon)
                                    {
                                        vi.IconSource =
                                            // ReSharper disable once AssignNullToNotNullAttribute
                                            new BitmapImage(new Uri(
                                                                    "pack://application:,,,/CynoDor.SharedUI;component/Images/folder.png",
                                                                    UriKind.RelativeOrAbsolute));
                                    }
                                    else
                                    {
                                        vi.IconSource = IconResourceReader.GetIcon(generatedEntry);
                                        vi.IconType = IconTypeToExclude.Invert();
                                    }
                                }
                                icons.Add(vi);
                                AllNodes.Add(generatedEntry, vi);
                            }
                            // Later segments of this entry hang below this root, whether it was
                            // new or already present.
                            parent = AllNodes[generatedEntry];
                            continue;
                        }
                        {
                            var key = keys[index];
                            if (isFileIcon)
                            {
                                // File keys drop the root name: "Icons\save.png" gives
                                // "\save.png", and "App\Other\x.png" gives "..\other", then
                                // "..\other\x.png". These forms match what SelectedIcon is turned
                                // into after the loop.
                                if (listEntry.Contains(baseDirName))
                                {
                                    if (index == 1)
                                    {
                                        generatedEntry = "\\" + key.ToLower();
                                    }
                                    else
                                    {
                                        generatedEntry = generatedEntry + "\\" + key.ToLower();
                                    }
                                }
                                else
                                {
                                    if (index == 1)
                                    {
                                        generatedEntry = "..\\" + key.ToLower();
                                    }
                                    else
                                    {
                                        generatedEntry = generatedEntry + "\\" + key.ToLower();
                                    }
                                }
                            }
                            else
                            {
                                // DLL keys repeat the resource path in lowercase, e.g.
                                // "Images/Save.png" gives "images", then "images/save.png", which
                                // is also the name passed to GetIcon for leaves.
                                generatedEntry = generatedEntry + "/" + key.ToLower();
                            }
                            if (!AllNodes.ContainsKey(generatedEntry))
                            {
                                var vi = new IconViewModel(parent);
                                // The displayed name drops size suffixes and file extensions.
                                string headerValue = GetIconHeader(key);
                                vi.Header = headerValue;
                                if (isFileIcon)
                                {
                                    vi.IconSource =
                                        new BitmapImage(
                                            new Uri(
                                                "pack://application:,,,/CynoDor.SharedUI;component/Images/folder.png",
                                                UriKind.RelativeOrAbsolute));
                                    vi.IconType = IconTypeToExclude.Invert();
                                    vi.IconSize = 18;
                                }
                                var correspondingSmallIconName = string.Empty;
                                var correspondingLargeIconName = string.Empty;

                                // File mode looks for the size marker in the full path, DLL mode
                                // only in the current segment.
                                string resourceName = isFileIcon ? listEntry : key;
                                if (resourceName.Contains(SmallIconSize))
                                {
                                    // Example: "save_16x16.png" gives the large name
                                    // "save_32x32.png"; "save_32x32.png" gives the small one the
                                    // other way round. Names with neither marker leave both names
                                    // empty.
                                    correspondingLargeIconName = resourceName.Replace("16", "32");
                                    correspondingSmallIconName = resourceName;
                                }
                                if (resourceName.Contains(LargeIconSize))
                                {
                                    correspondingSmallIconName = resourceName.Replace("32", "16");
                                    correspondingLargeIconName = resourceName;
                                }
                                if (isFileIcon)
                                {
                                    var existSmallFileName = correspondingSmallIconName;
                                    var existLargeFileName = correspondingLargeIconName;
                                    // File.Exists on an empty name is false, so entries without a
                                    // size marker get no suffix. With both files present the leaf
                                    // reads e.g. "save (16,32)".
                                    if (File.Exists(existSmallFileName) && (File.Exists(existLargeFileName)))
                                    {
                                        headerValue += HeaderSuffix.Both.GetEnumDescription();
                                    }
                                    else if (File.Exists(existSmallFileName) && !File.Exists(existLargeFileName))
                                    {
                                        headerValue += HeaderSuffix.SmallOnly.GetEnumDescription();
                                    }
                                    else if (!File.Exists(existSmallFileName) && (File.Exists(existLargeFileName)))
                                    {
                                        headerValue += HeaderSuffix.LargeOnly.GetEnumDescription();
                                    }
                                    // Only the last segment becomes a selectable icon with Key and
                                    // image; intermediate file nodes keep the stripped header and
                                    // the folder image.
                                    if (index == keys.Count - 1)
                                    {
                                        vi.Header = headerValue;
                                        vi.Key = generatedEntry;
                                        var bitmap = new BitmapImage();
                                        bitmap.BeginInit();
                                        bitmap.UriSource = new Uri(listEntry);
                                        bitmap.EndInit();
                                        vi.IconSource = bitmap;
                                        vi.IconType = IconTypeToExclude.Invert();
                                    }
                                }
                                else
                                {
                                    // Despite the names, big holds a list entry containing the
                                    // small-variant name and small holds one containing the
                                    // large-variant name, so the branches below mean both sizes,
                                    // 16 only and 32 only.
                                    var big = list.FirstOrDefault(s => s.Contains(correspondingSmallIconName) && !string.IsNullOrEmpty(correspondingSmallIconName));
                                    var small = list.FirstOrDefault(s => s.Contains(correspondingLargeIconName) && !string.IsNullOrEmpty(correspondingLargeIconName));
                                    if (!string.IsNullOrEmpty(big) && (!string.IsNullOrEmpty(small)))
                                    {
                                        vi.Header = headerValue + HeaderSuffix.Both.GetEnumDescription();
                                    }
                                    else if (!string.IsNullOrEmpty(big) && string.IsNullOrEmpty(small))
                                    {
                                        vi.Header = headerValue + HeaderSuffix.SmallOnly.GetEnumDescription();
                                    }
                                    else if (string.IsNullOrEmpty(big) && (!string.IsNullOrEmpty(small)))
                                    {
                                        vi.Header = headerValue + HeaderSuffix.LargeOnly.GetEnumDescription();
                                    }
                                    else if (string.IsNullOrEmpty(big) && string.IsNullOrEmpty(small))
                                    {
                                        vi.Header = headerValue;
                                    }
                                    if (index == keys.Count - 1)
                                    {
                                        vi.Key = generatedEntry;
                                        vi.IconSource = IconResourceReader.GetIcon(generatedEntry);
                                        vi.IconType = IconTypeToExclude.Invert();
                                    }
                                }
                                // Children are added under the node reached by the previous
                                // segment, so shared prefixes reuse the same branch.
                                parent?.Children.Add(vi);
                                AllNodes.Add(generatedEntry, vi);
                            }
                            parent = AllNodes[generatedEntry];
                        }
                    }
                }
                if (isFileIcon)
                {
                    // In file mode a SelectedIcon without ".." gets a leading "\" so it matches
                    // the keys built above; a null SelectedIcon stays null.
                    SelectedIcon = (SelectedIcon?.Contains("..") == false)
                                       ? "\\" + SelectedIcon
                                       : SelectedIcon;
                }
                generatedEntry = string.Empty;
                // Preselection runs only when the whole lowercased SelectedIcon is a key. The
                // prefix walk then stops where the rebuilt prefix equals it, e.g. "\a\save.png"
                // splits into "", "a", "save.png" and matches at "\a\save.png".
                if (SelectedIcon != null && AllNodes.ContainsKey(SelectedIcon.ToLower()))
                {
                    keys = (!isFileIcon
                                  ? SelectedIcon.Split("/".ToCharArray()).ToList()
                                  : SelectedIcon.Split("\\".ToCharArray()).ToList());

                    for (var index = 0; index < keys.Count; index++)
                    {
                        if (index == 0)
                        {
                            generatedEntry = keys[index].ToLower();
                        }
                        else
                        {
                            if (isFileIcon)
                            {
                                generatedEntry = generatedEntry + "\\" + keys[index].ToLower();
                            }
                            else
                            {
                                generatedEntry = generatedEntry + "/" + keys[index].ToLower();
                            }
                        }
                        if (AllNodes.ContainsKey(generatedEntry) &&
                            generatedEntry.ToLower() == SelectedIcon.ToLower())
                        {
                            // Setting SelectedVI also moves the navigator and rewrites
                            // SelectedIcon from the node's Key.
                            SelectedVI = AllNodes[generatedEntry];
                            break;
                        }
                    }
                }
                else
                {
                    // Without a match only the first root is expanded.
                    if (icons.Count > 0)
                    {
                        icons[0].IsExpanded = true;
                    }
                }
            }
            finally
            {
                ViewHelper.ResetCursor(Win);
            }
            return icons;
        }

        /// <summary>
        /// Returns the immediate subfolders holding at least one .png, .ico, .bmp, .jpeg or .gif
        /// file; a folder that throws while being read is written to the console and left out.
        /// </summary>
        public static IEnumerable<DirectoryInfo> GetIconDirectoryInfos(DirectoryInfo dirinfo)
        {
            var dirs = new List<DirectoryInfo>();
            foreach (var dir in dirinfo.GetDirectories())
            {
                try
                {
                    if (dir.EnumerateFiles().Any(file => file.Name.ToLower().EndsWith(".png") || file.Name.ToLower().EndsWith(".ico") ||
                                                         file.Name.ToLower().EndsWith(".bmp") || file.Name.ToLower().EndsWith(".jpeg") ||
                                                         file.Name.ToLower().EndsWith(".gif")))
                    {
                        dirs.Add(dir);
                    }
                }
                catch (Exception e)
                {
                    Console.WriteLine(e);
                }
            }
            return dirs;
        }

        /// <summary>
        /// Lists only the folder's own files, matching extensions after lowercasing the name; the
        /// sequence is evaluated lazily.
        /// </summary>
        public static IEnumerable<FileInfo> GetIconFileInfos(DirectoryInfo dirinfo)
        {
            return dirinfo.EnumerateFiles().Where
                (file => file.Name.ToLower().EndsWith(".png") || file.Name.ToLower().EndsWith(".ico") || file.Name.ToLower().EndsWith(".bmp") || file.Name.ToLower().EndsWith(".jpeg") || file.Name.ToLower().EndsWith(".gif"));
        }

        /// <summary>
        /// Collects full paths from each qualifying subfolder of BaseDirectory's parent, then from
        /// the parent itself; BaseDirectory is used in the parent's place when it has no parent.
        /// Files whose names contain the excluded type's description are left out.
        /// </summary>
        private List<string> GetFileIconsList(IconType iconTypeToExclude)
        {
            var baseDir = new DirectoryInfo(BaseDirectory);
            var iconNames = new List<string>();
            var parentDirectory = baseDir.Parent == null ? baseDir : new DirectoryInfo(baseDir.Parent.FullName);
            foreach (var dir in GetIconDirectoryInfos(parentDirectory))
            {
                iconNames.AddRange(GetIconFileInfos(dir).Where(f => !f.Name.Contains(iconTypeToExclude.GetEnumDescription()))
                                                        .Select(file => file.FullName));
            }

            IEnumerable<FileInfo> iconFileInfos = GetIconFileInfos(parentDirectory);
            iconNames.AddRange(iconFileInfos.Where(f => !f.Name.Contains(iconTypeToExclude.GetEnumDescription()))
                                            .Select(file => file.FullName));
            return iconNames;
        }

        public string GetIconHeader(string headerValue)
        {
            // Order matters: "_16x16.png" is removed before ".png", so "save_16x16.png" becomes
            // "save" rather than "save_16x16".
            foreach (var item in new List<string>
            {
                "_16x16.png",
                "_32x32.png",
                "16x16.png",
                "32x32.png",
                ".png",
                ".jpg",
                ".ico",
                ".bmp",
                ".jpeg",
                ".gif"
            })
            {
                headerValue = headerValue.ReplaceWith(item, "");
            }
            return headerValue;
        }

        /// <summary>
        /// Letter navigation matches nodes whose Header starts with the letter, ignoring case under
        /// the current culture.
        /// </summary>
        private bool CheckNode(ITreeViewNode node, string letter)
        {
            var vi = node as IconViewModel;
            return vi != null && vi.Header.StartsWith(letter, StringComparison.CurrentCultureIgnoreCase);
        }

        /// <summary>
        /// Descriptions are appended to headers to show which sizes of an icon exist.
        /// </summary>
        public enum HeaderSuffix
        {
            [Description(" (16,32)")]
            Both = 0,
            [Description(" (16)")]
            SmallOnly = 1,
            [Description(" (32)")]
            LargeOnly = 2,
        }

        /// <summary>
        /// Datei and MapInfo double as positions in IconSourceTypes; CustomDLL is matched by name,
        /// not by position.
        /// </summary>
        public enum IconSources
        {
            Datei = 0,
            MapInfo = 1,
            CustomDLL = 2
        }

        /// <summary>
        /// Called after Prepare: reveals the preselected node by expanding its direct parent, or
        /// selects the only root when nothing was preselected.
        /// </summary>
        public void Init()
        {
            if (SelectedVI != null)
            {
                if (SelectedVI.Parent != null)
                {
                    SelectedVI.Parent.IsExpanded = true;
                }
                SelectedVI.IsSelected = true;
                RaisePropertyChanged(nameof(SelectedVI));
            }
            else
            {
                if (Icons.Count == 1)
                {
                    Icons[0].IsSelected = true;
                }
            }
        }

        /// <summary>
        /// DllFileName and SelectedIcon must be set before GetIcons so the tree is built from the
        /// right source and the preselection finds its node.
        /// </summary>
        public void Prepare(string dllFileName, string selectedIcon)
        {
            DllFileName = dllFileName;
            SelectedIcon = selectedIcon;
            if (string.IsNullOrWhiteSpace(DllFileName))
            {
                if (SelectedIndex != (int) IconSources.Datei)
                {
                    SelectedIndex = (int) IconSources.Datei;
                }
                Icons = GetIcons(IconTypeToExclude, true);
                return;
            }
            // For a missing DLL the tree is emptied before the exception is thrown, so the view
            // shows no stale icons; the caller has to handle the exception.
            if (!ResourceReader.CheckFile(GetFullName(DllFileName)))
            {
                Icons = new ObservableCollection<IconViewModel>();
                throw new Exception(string.Format(CynoDor.SharedUI.Resources.UiResource.IconChooserErrorDLL, Path.GetFileName(GetFullName(DllFileName)).Highlight()));
            }
            Icons = GetIcons(IconTypeToExclude, false);
        }

        /// <summary>
        ///     activate by code behind
        /// </summary>
        public virtual void FindByLetter(string keyPressed)
        {
            LetterNavigator.FindByLetter(keyPressed);
        }

        /// <summary>
        ///     activates the navigation
        /// </summary>
        public virtual void FindByLetter(Key key)
        {
            LetterNavigator.FindByLetter(key);
        }

        /// <summary>
        /// Trimmed folder of the ribbon file; null while no file name is set.
        /// </summary>
        public string ResourcePath => Path.GetDirectoryName(XmlResourceFileName)?.Trim();

        public string SelectedIconUri
        {
            get
            {
                var selectedIcon = SelectedIcon;
                if (SelectedIconSourceType == IconSources.Datei.ToString())
                {
                    // File icons are returned as the path with forward slashes.
                    return selectedIcon.Replace(@"\", "/");
                }
                var dll = Path.GetFileNameWithoutExtension(DllFileName);
                return $"pack://application:,,,/{dll};component/{selectedIcon}";
            }
        }

        /// <summary>
        /// Appends ".dll" if needed and looks in the MapInfo directory for MapInfo.StyleResources
        /// names and in BaseDirectory for all others, e.g. "MyIcons" becomes
        /// "&lt;BaseDirectory&gt;\MyIcons.dll". If that file is missing, the name is tried as
        /// given; an empty string means neither exists.
        /// </summary>
        public string GetFullName(string file)
        {
            if (file.IsEmpty())
            {
                return string.Empty;
            }
            string dllFileName = file.EnsureEndsWith(".dll");
            string baseDirectory = dllFileName.Contains("MapInfo.StyleResources")
                                           ? MapInfoGis.GetMapInfoDirectory(0)
                                           : BaseDirectory;
            var dllPath = dllFileName;
            if (baseDirectory.IsNotEmpty())
            {
                dllPath = Path.Combine(baseDirectory, dllFileName);
            }
            var inf = new FileInfo(dllPath);
            if (inf.Exists)
            {
                file = inf.FullName;
            }
            else
            {
                inf = new FileInfo(dllFileName);
                file = inf.Exists ? inf.FullName : string.Empty;
            }
            return file;
        }

        /// <summary>
        /// Loaded from settings on first read; the change handler is attached only after the saved
        /// entries are added, so loading them triggers no save.
        /// </summary>
        public LastUsedCollection<LastUsedSearchEntry> SearchHistory
        {
            get
            {
                if (_searchHistory != null)
                {
                    return _searchHistory;
                }
                _searchHistory = new LastUsedCollection<LastUsedSearchEntry>(9);
                if (Properties.Settings.Default.IconChooserSearchHistory != null)
                {
                    foreach (var item in Properties.Settings.Default.IconChooserSearchHistory)
                    {
                        _searchHistory.AddInitial(new LastUsedSearchEntry(item));
                    }
                }
                _searchHistory.ListChanged += SearchHistory_ListChanged;
                return _searchHistory;
            }
        }

        /// <summary>
        /// Writes the current names back to the settings and saves them on every change to the
        /// history.
        /// </summary>
        private void SearchHistory_ListChanged()
        {
            Properties.Settings.Default.IconChooserSearchHistory = SearchHistory.Names.ToArray();
            Properties.Settings.Default.Save();
        }

        #endregion
    }
}
