/*
 * Window code-behind that links a source tree and a target tree to the AssignViewModel it receives
 * and uses as data context. Selection changes are copied into the view model. A double-click moves
 * a node to the other tree, and key presses outside text boxes start a letter search in the
 * matching tree. DataChanged passes on the view model's change flag to whoever opened the window.
 */
using CynoDor.Extensions;
using CynoDor.SharedUI.Extensions;
using CynoDor.SharedUI.ViewModel;
using CynoDor.SharedUI.Windows.Assign.ViewModels;
using MahApps.Metro.Controls;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using CynoDor.SharedUI.Windows.TaskDialog;

namespace CynoDor.SharedUI.Windows.Assign.Views
{
    /// <summary>
    ///     Interaktionslogik für AssignView.xaml
    /// </summary>
    public partial class AssignView : MetroWindow
    {
        /// <summary>
        /// vm must not be null, because it is dereferenced right away. The loading indicator starts
        /// collapsed, and ChangeOfProperty runs only after the data context and visibility are in
        /// place.
        /// </summary>
        public AssignView(AssignViewModel vm)
        {
            InitializeComponent();
            ViewModel = vm;
            DataContext = ViewModel;
            vm.LoadingVisibility = Visibility.Collapsed;
            vm.ChangeOfProperty();
        }

        /// <summary>
        /// Works like the other constructor, except that the caller supplies the loading indicator
        /// visibility instead of it always being collapsed.
        /// </summary>
        public AssignView(AssignViewModel vm, Visibility vis)
        {
            InitializeComponent();
            ViewModel = vm;
            DataContext = ViewModel;
            vm.LoadingVisibility = vis;
            vm.ChangeOfProperty();
        }

        private AssignViewModel ViewModel { get; }

        /// <summary>
        /// False when there is no view model; otherwise the view model's own flag.
        /// </summary>
        public bool DataChanged => ViewModel != null && ViewModel.DataChanged;

        private void SourceTreeViewSelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            try
            {
                var treeView = sender as TreeView;
                if (treeView == null || ViewModel == null)
                {
                    return;
                }

                // The item and sub-item selections both get the same node. A selection that is not
                // a BaseTreeViewItem sets both to null, and any exception from these setters is
                // caught and dropped.
                ViewModel.SelectedSourceItem = treeView.SelectedItem as BaseTreeViewItem;
                ViewModel.SelectedSubSourceItem = treeView.SelectedItem as BaseTreeViewItem;
            }
            catch (System.Exception)
            {
            }
        }

        private void TargetTreeViewSelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            try
            {
                var treeView = sender as TreeView;
                if (treeView == null || ViewModel == null)
                {
                    return;
                }

                ViewModel.SelectedTargetItem = treeView.SelectedItem as BaseTreeViewItem;
                ViewModel.SelectedsubTargetItem = treeView.SelectedItem as BaseTreeViewItem;
            }
            catch (System.Exception)
            {
            }
        }

        private void SourceTreeViewMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            var dependencyObject = e.OriginalSource as DependencyObject;
            if (dependencyObject == null)
            {
                return;
            }

            // The click usually lands on an inner element of the node template, so the code walks
            // up to the enclosing TreeViewItem and takes its DataContext. A click outside any
            // node, or on a node whose data is not a BaseTreeViewItem, stops below without moving
            // anything.
            var treeViewItem = dependencyObject.FindAnchestor<TreeViewItem>();
            var vm = treeViewItem?.DataContext as BaseTreeViewItem;

            if (vm == null)
            {
                return;
            }

            ViewModel.MoveSelectedSourceToTargetAndRefresh(vm);
        }

        private void TargetTreeViewMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            var dependencyObject = e.OriginalSource as DependencyObject;
            if (dependencyObject == null)
            {
                return;
            }

            var treeViewItem = dependencyObject.FindAnchestor<TreeViewItem>();
            var vm = treeViewItem?.DataContext as BaseTreeViewItem;

            if (vm == null)
            {
                return;
            }

            ViewModel.MoveSelectedTargetToSourceAndRefresh(vm);
        }

        private void SourceTreeViewKeyUp(object sender, KeyEventArgs e)
        {
            // Keys from a text box inside the tree are skipped, so typing text does not trigger
            // the letter search.
            if (!(e.OriginalSource is TextBox))
            {
                ViewModel.FindByLetter(e.Key);
            }
        }

        private void TargetTreeViewKeyUp(object sender, KeyEventArgs e)
        {
            if (!(e.OriginalSource is TextBox))
            {
                ViewModel.FindByTargetLetter(e.Key);
            }
        }

        private void CancelClick(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
