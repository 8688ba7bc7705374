#region using
using System;
using System.Windows;
using System.Windows.Controls;
using CynoDor.RibbonDesigner.ViewModel.ControlModels;
using CynoDor.SharedUI.ViewModel;
#endregion using

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Tree of a ribbon file's view items (also used by 042's ribbon chooser).
    /// </summary>
    public partial class MiRibbonTree : UserControl
    {
        public MiRibbonTree()
        {
            InitializeComponent();
            DataContext = ViewModel;
        }

        public MiRibbonTreeVM ViewModel { get; } = new MiRibbonTreeVM();

        /// <summary>
        /// The tree node selected last; its DataContext is the view item.
        /// </summary>
        public TreeViewItem SelectedNodeItem { get; private set; }

        /// <summary>
        /// Raised when another node was selected.
        /// </summary>
        public event EventHandler TreeItemChanged;

        private void CntTree_ItemSelected(object sender, RoutedEventArgs e)
        {
            SelectedNodeItem = e.OriginalSource as TreeViewItem;
            ViewModel.SelectedVI = SelectedNodeItem?.DataContext as MiUiBaseVI;
            TreeItemChanged?.Invoke(this, EventArgs.Empty);
        }
    }

    public class MiRibbonTreeVM : ViewModelBase
    {
        MiUiVI _uiVI;
        MiUiBaseVI _selectedVI;

        /// <summary>
        /// Reads the ribbon files the tree shows.
        /// </summary>
        public AddInFile FileManager { get; set; } = new AddInFile();

        public MiUiVI UiVI
        {
            get => _uiVI;
            set
            {
                _uiVI = value;
                RaisePropertyChanged(nameof(UiVI));
            }
        }

        public MiUiBaseVI SelectedVI
        {
            get => _selectedVI;
            set
            {
                if (_selectedVI == value) return;
                _selectedVI = value;
                RaisePropertyChanged(nameof(SelectedVI));
            }
        }
    }
}
