/*
 * Code-behind for a dialog that lets the user pick an icon from a file, the MapInfo style
 * resources or a resource DLL. The constructors map the incoming DLL name to a source index and
 * DLL path, then pass both to the view model's Prepare. The combo box handler repeats the same
 * mapping when the user switches source. The lazily created view model's SelectedVI changes decide
 * whether OK is enabled. Loading runs the view model's Init and then moves focus to the tree.
 */
using CynoDor.Gis.MapInfo64;
using CynoDor.Icons.IconChooser.ViewModels;
using CynoDor.SharedUI.Resources;
using System;
using System.ComponentModel;
using System.IO;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using MahApps.Metro.Controls;
using Microsoft.Win32;

namespace CynoDor.Icons.IconChooser.Views
{
    /// <summary>
    /// Interaction logic for IconChooser.xaml
    /// </summary>
    public partial class IconChooserView : MetroWindow
    {
        #region Constructors

        public IconChooserView(string baseDirectory)
        {
            // Must be set before the ViewModel getter first runs, because the view model is built
            // with this directory and BaseDirectory cannot change afterwards.
            BaseDirectory = baseDirectory;
            InitializeComponent();
            
            // Reading ViewModel here creates it, if it does not exist yet, and subscribes to its
            // PropertyChanged.
            DataContext = ViewModel;
        }

        public IconChooserView(string baseDirectory, string dllFileName, string selectedIcon, string titleAddition,
            IconType iconTypeToExclude = IconType.Large, string xmlResourceFileName = null) : this(baseDirectory)
        {
            // Any failure, such as a non-empty DLL path that does not exist, leaves
            // WindowInitialized false and skips attaching the Loaded and KeyUp handlers, so
            // callers should check it before showing the window.
            try
            {
                if (!string.IsNullOrEmpty(dllFileName))
                {
                    var file = new FileInfo(dllFileName);
                    if (!file.Exists)
                        throw new Exception(string.Format(UiResource.ErrorIconNotFound, Path.GetFileName(dllFileName).Highlight()));
                }

                DllFileName = dllFileName;
                SelectedIcon = selectedIcon;

                ViewModel.XmlResourceFileName = xmlResourceFileName;
                ViewModel.IconTypeToExclude = iconTypeToExclude;
                ViewModel.TitleAddition = titleAddition;

                var dllNameWithoutExtension = Path.GetFileNameWithoutExtension(dllFileName);
                // An empty name or one starting with Datei selects the file source at index 0 with
                // no DLL.
                if (string.IsNullOrEmpty(dllNameWithoutExtension) || dllNameWithoutExtension.StartsWith(IconChooserViewModel.IconSources.Datei.ToString()))
                {
                    DllFileName = null;
                    ViewModel.SelectedIndex = 0;
                }
                else if (dllNameWithoutExtension.StartsWith(IconChooserViewModel.IconSources.MapInfo.ToString()))
                {
                    // MapInfo maps to index 1, with the DLL name taken from the MapInfo style
                    // resources path without its extension.
                    DllFileName = Path.GetFileNameWithoutExtension(MapInfoGis.GetMapInfoStyleResourcesPath());
                    ViewModel.SelectedIndex = 1;
                }
                else
                {
                    // Any other name drops its original folder and is rebuilt under BaseDirectory,
                    // e.g. "C:\x\Foo.dll" becomes BaseDirectory\Foo.dll; if "Foo" is not in
                    // IconSourceTypes, IndexOf yields -1.
                    DllFileName = Path.Combine(BaseDirectory, dllNameWithoutExtension + ".dll");
                    ViewModel.SelectedIndex = ViewModel.IconSourceTypes.IndexOf(dllNameWithoutExtension);
                }
                // Called only after SelectedIndex is set, so the view model loads icons for the
                // chosen source and preselects the given icon.
                ViewModel.Prepare(DllFileName, SelectedIcon);

                Loaded += IconChooser_Loaded;
                KeyUp += IconChooser_KeyUp;

                WindowInitialized = true;
            }
            catch (Exception)
            {
                WindowInitialized = false;
            }
        }
        #endregion

        #region Fields

        public bool WindowInitialized { get; private set; }

        private IconChooserViewModel _viewModel;
        public IconChooserViewModel ViewModel
        {
            get
            {
                if (_viewModel != null)
                    return _viewModel;

                _viewModel = new IconChooserViewModel(this, BaseDirectory);
                _viewModel.PropertyChanged += ViewModel_PropertyChanged;
                return _viewModel;
            }
        }

        private string SelectedIcon { get; set; }
        private string DllFileName { get; set; }
        private string BaseDirectory { get; }
        #endregion


        #region Methods

        /// <summary>
        /// Abbrechen nach einem KlickEvent
        /// </summary>
        private void CntCancel_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
        }

        /// <summary>
        /// OK nach einem KlickEvent
        /// </summary>
        private void CntOk_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }

        /// <summary>
        /// Neues Item im TreeView wird selektiert
        /// </summary>
        private void CntTree_SelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            ViewModel.SelectedVI = e.NewValue as IconViewModel;
        }

        
        /// <summary>
        /// High Light das Item im TreeView wird selektiert
        /// </summary>
        private void TreeViewItem_Selected(object sender, RoutedEventArgs e)
        {
            // Ignores selection events raised while the tree is built before the window has
            // loaded.
            if (IsLoaded)
            {
                var selectedItem = e.OriginalSource as TreeViewItem;
                if (selectedItem != null)
                {
                    ViewModel.SelectedNode = selectedItem;
                    selectedItem.BringIntoView();
                }
            }
        }

        /// <summary>
        /// Initialisiert das ViewModel und setzt den Fokus auf den TreeView
        /// </summary>
        private void IconChooser_Loaded(object sender, RoutedEventArgs e)
        {
            ViewModel.Init();

            // Focus is set after a 300 ms delay on a pool thread; Dispatcher.Invoke moves the
            // Focus call back to the UI thread.
            ThreadPool.QueueUserWorkItem(
                a =>
                {
                    Thread.Sleep(300);
                    CntTree.Dispatcher?.Invoke(new Action(() => CntTree.Focus()));
                });

        }


        /// <summary>
        /// Sucht ein Icon nach einem zu bestimmenden Buchstaben, wenn das Suchfeld nicht selektiert wird
        /// </summary>
        private void IconChooser_KeyUp(object sender, KeyEventArgs e)
        {
            // Keys typed into a TextBox, such as the search field, are not used to jump to an icon
            // by letter.
            if (!(e.OriginalSource is TextBox))
            {
                ViewModel.FindByLetter(e.Key);
            }
        }

        private void ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only SelectedVI changes affect the OK button; OK is enabled only when the selected
            // item has an IconSource, and any exception disables it.
            if (e.PropertyName != nameof(ViewModel.SelectedVI))
                return;

            try
            {
                if (ViewModel?.SelectedVI?.IconSource == null)
                {
                    CntOk.IsEnabled = false;
                    return;
                }
                var imageSource = ViewModel.SelectedVI.IconSource;
                CntOk.IsEnabled = imageSource != null;
            }
            catch
            {
                CntOk.IsEnabled = false;
            }
        }

        private void HandleDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // A double click accepts only a visible leaf item with an icon, so double-clicking a
            // group node does nothing.
            if (ViewModel.SelectedVI?.IconSource != null && ViewModel.SelectedVI.Children.Count == 0 && IsVisible)
            {
                CntOk_Click(this, null);
                Close();
            }
        }

        private void CmbIcons_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            string selValue = CmbIcons.SelectedValue.ToString();

            // Uses the same name-to-source mapping as the constructor, based on the selected combo
            // value.
            if (selValue.StartsWith(IconChooserViewModel.IconSources.MapInfo.ToString()))
            {
                DllFileName = Path.GetFileNameWithoutExtension(MapInfoGis.GetMapInfoStyleResourcesPath());
                ViewModel.SelectedIndex = 1;
            }
            else
            if (selValue.StartsWith(IconChooserViewModel.IconSources.Datei.ToString()))
            {
                DllFileName = null;
                ViewModel.SelectedIndex = 0;
            }
            else
            if (selValue.StartsWith(IconChooserViewModel.IconSources.CustomDLL.ToString()))
            {
                // For a custom DLL, the full path the user picked is kept as-is rather than
                // rebuilt under BaseDirectory, and its name is appended to IconSourceTypes and
                // selected.
                var openDlg = new OpenFileDialog() { RestoreDirectory = true };
                if (openDlg.ShowDialog() == true)
                {
                    DllFileName = openDlg.FileName;
                    string dllNameWithoutExtension = Path.GetFileNameWithoutExtension(DllFileName);
                    ViewModel.IconSourceTypes.Add(dllNameWithoutExtension);
                    ViewModel.SelectedIndex = ViewModel.IconSourceTypes.IndexOf(dllNameWithoutExtension);
                }
                else
                {
                    // When the dialog is cancelled, the CustomDLL entry is reselected and
                    // DllFileName keeps its previous value.
                    string defaultName = IconChooserViewModel.IconSources.CustomDLL.ToString();
                    ViewModel.SelectedIndex = ViewModel.IconSourceTypes.IndexOf(defaultName);
                }
            }
            else
            {
                DllFileName = Path.Combine(BaseDirectory, selValue + ".dll");
                ViewModel.SelectedIndex = ViewModel.IconSourceTypes.IndexOf(selValue);
            }

            // Reloads icons for the new source, still preselecting the icon passed to the
            // constructor.
            ViewModel.Prepare(DllFileName, SelectedIcon);

        }

        #endregion
    }
}
