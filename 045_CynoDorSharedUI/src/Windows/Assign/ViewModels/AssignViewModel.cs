/*
 * Drives a two-pane assignment view in which items sit in a source tree and a target tree and move
 * between them by commands or drag and drop. Each collection assigned to SourceData or TargetData
 * gets its default collection view sorted by the matching order list. That collection is also
 * handed to a letter navigator for keyboard jumps. Selection setters keep the navigators and
 * command bindings in step. Every move runs a move hook, sets DataChanged to true, then calls the
 * source and target refresh hooks with an item to select. The hook bodies are empty in this class,
 * so the data work has to come from overriding members.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using CynoDor.SharedUI.Commands;
using CynoDor.SharedUI.Contracts;
using CynoDor.SharedUI.Controls.Treeview.BL;
using CynoDor.SharedUI.Controls.Treeview.ViewModel;
using CynoDor.SharedUI.DragDrop;
using CynoDor.Extensions;
using CynoDor.SharedUI.Extensions;
using CynoDor.SharedUI.Tools;
using CynoDor.SharedUI.ViewModel;

namespace CynoDor.SharedUI.Windows.Assign.ViewModels
{
    public class AssignViewModel : ViewModelBase, IDropTarget
    {
        private bool _dataChanged;
        private string _icon;
        private string _titleText;
        private string _groupText;
        private string _descriptionText;
        private string _sourceHeaderText;
        private string _targetHeaderText;
        /// <summary>
        /// These fields are protected; each view is the default view of its collection and carries
        /// the sort descriptions.
        /// </summary>
        protected CollectionView _sourceDataView;
        protected ObservableCollection<BaseTreeViewItem> _sourceData;
        protected CollectionView _targetDataView;
        protected ObservableCollection<BaseTreeViewItem> _targetData;
        private TreeViewItemViewModel _selectedSourceItem;
        private TreeViewItemViewModel _selectedSubSourceItem;
        private TreeViewItemViewModel _selectedTargetItem;
        private TreeViewItemViewModel _selectedsubTargetItem;
        private Visibility _loadingVisibility;
        private ICommand _moveSelectedSourceToTargetCommand;
        private ICommand _moveSelectedTargetToSourceCommand;
        private ICommand _okCommand;
        private TreeviewLetterNavigator<BaseTreeViewItem> _letterNavigator;
        private TreeviewLetterNavigator<BaseTreeViewItem> _targetLetterNavigator;
        /// <summary>
        /// Sort keys are applied in order and ascending, so items sort by Hierarchy first and Name
        /// only breaks ties. Changing the order after a collection is assigned does not re-sort the
        /// existing view.
        /// </summary>
        private IEnumerable<string> _sourceOrder = new[] { "Hierarchy", "Name" };

        private IEnumerable<string> _targetOrder = new[] { "Hierarchy", "Name" };

        /// <summary>
        /// Set to true by every move and never reset within this class.
        /// </summary>
        public bool DataChanged
        {
            get => _dataChanged;
            set
            {
                if (_dataChanged == value)
                {
                    return;
                }

                _dataChanged = value;
                RaisePropertyChanged(nameof(DataChanged));
            }
        }

        public IEnumerable<string> SourceOrder
        {
            get => _sourceOrder;
            set
            {
                // Reference comparison: assigning a new array with the same names still counts as
                // a change.
                if (Equals(SourceOrder, value))
                {
                    return;
                }

                _sourceOrder = value;
                RaisePropertyChanged(nameof(SourceOrder));
            }
        }

        public IEnumerable<string> TargetOrder
        {
            get => _targetOrder;
            set
            {
                if (Equals(TargetOrder, value))
                {
                    return;
                }

                _targetOrder = value;
                RaisePropertyChanged(nameof(TargetOrder));
            }
        }

        public string Icon
        {
            get => _icon;
            set
            {
                if (string.Equals(_icon, value, StringComparison.Ordinal))
                {
                    return;
                }

                _icon = value;
                RaisePropertyChanged(nameof(Icon));
            }
        }

        public string TitleText
        {
            get => _titleText;
            set
            {
                if (string.Equals(_titleText, value, StringComparison.Ordinal))
                {
                    return;
                }

                _titleText = value;
                RaisePropertyChanged(nameof(TitleText));
            }
        }

        public string GroupText
        {
            get => _groupText;
            set
            {
                if (string.Equals(_groupText, value, StringComparison.Ordinal))
                {
                    return;
                }

                _groupText = value;
                RaisePropertyChanged(nameof(GroupText));
            }
        }

        public string DescriptionText
        {
            get => _descriptionText;
            set
            {
                if (string.Equals(_descriptionText, value, StringComparison.Ordinal))
                {
                    return;
                }

                _descriptionText = value;
                RaisePropertyChanged(nameof(DescriptionText));
            }
        }

        public string SourceHeaderText
        {
            get => _sourceHeaderText;
            set
            {
                if (string.Equals(_sourceHeaderText, value, StringComparison.Ordinal))
                {
                    return;
                }

                _sourceHeaderText = value;
                RaisePropertyChanged(nameof(SourceHeaderText));
            }
        }

        public string TargetHeaderText
        {
            get => _targetHeaderText;
            set
            {
                if (string.Equals(_targetHeaderText, value, StringComparison.Ordinal))
                {
                    return;
                }

                _targetHeaderText = value;
                RaisePropertyChanged(nameof(TargetHeaderText));
            }
        }

        public ObservableCollection<BaseTreeViewItem> SourceData
        {
            get => _sourceData;
            set
            {
                if (Equals(SourceData, value))
                {
                    return;
                }

                _sourceData = value;
                // Null clears the view field but leaves the navigator's items as they were.
                if (_sourceData == null)
                {
                    _sourceDataView = null;
                }
                else
                {
                    // GetDefaultView returns the view shared by every binding to this collection,
                    // so the sort added here shows wherever the collection is bound directly.
                    _sourceDataView = (CollectionView)CollectionViewSource.GetDefaultView(_sourceData);
                    AddCollectionViewSortDescriptions(ref _sourceDataView, SourceOrder);
                    // Replaces the navigator's initial wrapper around the view with the raw
                    // collection; reading LetterNavigator here creates it if needed.
                    LetterNavigator.TreeViewItems = _sourceData;
                }

                RaisePropertyChanged(nameof(SourceData));
            }
        }

        public ObservableCollection<BaseTreeViewItem> TargetData
        {
            get => _targetData;
            set
            {
                if (Equals(TargetData, value))
                {
                    return;
                }

                // Same steps as SourceData, using TargetOrder and the target navigator.
                _targetData = value;
                if (_targetData == null)
                {
                    _targetDataView = null;
                }
                else
                {
                    _targetDataView = (CollectionView)CollectionViewSource.GetDefaultView(_targetData);
                    AddCollectionViewSortDescriptions(ref _targetDataView, TargetOrder);
                    TargetLetterNavigator.TreeViewItems = _targetData;
                }

                RaisePropertyChanged(nameof(TargetData));
            }
        }

        public TreeViewItemViewModel SelectedSourceItem
        {
            get => _selectedSourceItem;
            set
            {
                if (Equals(_selectedSourceItem, value))
                {
                    return;
                }

                _selectedSourceItem = value;
                // Raising the command's property name makes anything bound to the command re-read
                // it after the selection changes.
                RaisePropertyChanged("MoveSelectedSourceToTargetCommand");
                RaisePropertyChanged(nameof(SelectedSourceItem));
                // The explicit cast throws InvalidCastException for a selection that is not a
                // BaseTreeViewItem; null is passed through to the navigator.
                LetterNavigator.SelectedNode = (BaseTreeViewItem)value;
            }
        }

        public virtual TreeViewItemViewModel SelectedSubSourceItem
        {
            get => _selectedSubSourceItem;
            set
            {
                if (Equals(_selectedSubSourceItem, value))
                {
                    return;
                }

                // A sub-selection updates only the navigator and raises no command notification,
                // so the move commands depend on SelectedSourceItem alone.
                _selectedSubSourceItem = value;

                RaisePropertyChanged(nameof(SelectedSubSourceItem));
                LetterNavigator.SelectedNode = (BaseTreeViewItem)value;
            }
        }

        public TreeViewItemViewModel SelectedTargetItem
        {
            get => _selectedTargetItem;
            set
            {
                if (Equals(_selectedTargetItem, value))
                {
                    return;
                }

                _selectedTargetItem = value;
                // OkCommand is re-raised too because its enable check reads SelectedTargetItem.
                RaisePropertyChanged("MoveSelectedTargetToSourceCommand");
                RaisePropertyChanged("OkCommand");
                RaisePropertyChanged(nameof(SelectedTargetItem));
                TargetLetterNavigator.SelectedNode = (BaseTreeViewItem)value;
            }
        }

        public virtual TreeViewItemViewModel SelectedsubTargetItem
        {
            get => _selectedsubTargetItem;
            set
            {
                if (Equals(_selectedsubTargetItem, value))
                {
                    return;
                }

                _selectedsubTargetItem = value;

                RaisePropertyChanged(nameof(SelectedsubTargetItem));
                TargetLetterNavigator.SelectedNode = (BaseTreeViewItem)value;
            }
        }

        /// <summary>
        /// Defaults to Visibility.Visible, the enum's zero value, until a caller sets it.
        /// </summary>
        public Visibility LoadingVisibility
        {
            get => _loadingVisibility;
            set
            {
                if (_loadingVisibility == value)
                {
                    return;
                }

                _loadingVisibility = value;
                RaisePropertyChanged(nameof(LoadingVisibility));
            }
        }

        /// <summary>
        /// Raises a LoadingVisibility notification without changing the value, so bindings re-read
        /// it.
        /// </summary>
        public void ChangeOfProperty()
        {
            RaisePropertyChanged(nameof(LoadingVisibility));
        }

        /// <summary>
        /// Created once on first read. Its enable check goes through the virtual CanMove method, so
        /// overrides can change it, while OkCommand's check is fixed to SelectedTargetItem being
        /// set.
        /// </summary>
        public ICommand MoveSelectedSourceToTargetCommand => _moveSelectedSourceToTargetCommand ?? (_moveSelectedSourceToTargetCommand = new ViewModelCommand<AssignViewModel>(this, x => CanMoveSelectedSourceToTargetCommand(), x =>
        {
            ExecuteMoveSelectedSourceToTargetCommand();
        }));

        public ICommand MoveSelectedTargetToSourceCommand => _moveSelectedTargetToSourceCommand ?? (_moveSelectedTargetToSourceCommand = new ViewModelCommand<AssignViewModel>(this, x => CanMoveSelectedTargetToSourceCommand(), x =>
        {
            ExecuteMoveSelectedTargetToSourceCommand();
        }));

        public ICommand OkCommand => _okCommand ?? (_okCommand = new ViewModelCommand<AssignViewModel>(this, x => SelectedTargetItem != null, x =>
        {
            ExecuteSaveCollection();
        }));

        /// <summary>
        /// Built on first read around the source view as it stands at that moment, and it scans
        /// only visible items. Once SourceData is assigned, its setter swaps in the collection
        /// itself.
        /// </summary>
        public TreeviewLetterNavigator<BaseTreeViewItem> LetterNavigator => _letterNavigator ?? (_letterNavigator = new TreeviewLetterNavigator<BaseTreeViewItem>
        {
            TreeViewItems = new EnumerableWrapper<BaseTreeViewItem>(_sourceDataView),
            Strategy = ScanStrategy.ScanOnlyVisibleItems,
            ItemStartsWithFunction = CheckNode
        });

        public TreeviewLetterNavigator<BaseTreeViewItem> TargetLetterNavigator => _targetLetterNavigator ?? (_targetLetterNavigator = new TreeviewLetterNavigator<BaseTreeViewItem>
        {
            TreeViewItems = new EnumerableWrapper<BaseTreeViewItem>(_targetDataView),
            Strategy = ScanStrategy.ScanOnlyVisibleItems,
            ItemStartsWithFunction = CheckNode
        });

        /// <summary>
        /// Matches when the node is a BaseTreeViewItem whose Name starts with the letter, ignoring
        /// case in the current culture. For example, Name "alpha" matches letter "A", while any
        /// other node type returns false.
        /// </summary>
        private bool CheckNode(ITreeViewNode node, string letter)
        {
            var item = node as BaseTreeViewItem;
            return item?.Name.StartsWith(letter, StringComparison.CurrentCultureIgnoreCase) == true;
        }

        protected virtual void ExecuteMoveSelectedSourceToTargetCommand()
        {
            // Only one level is climbed: a selected grandchild moves its parent, not the top-level
            // item. The parent cast throws if that parent is not a BaseTreeViewItem.
            if (SelectedSourceItem is BaseTreeViewItem item)
            {
                var parent = item.Parent;
                if (parent != null)
                {
                    item = (BaseTreeViewItem)parent;
                }

                MoveSelectedSourceToTargetAndRefresh(item);
            }
        }

        protected virtual void ExecuteSaveCollection()
        {
            // Save uses the same parent step as the move commands and does nothing without a
            // target selection.
            if (SelectedTargetItem is BaseTreeViewItem item)
            {
                var parent = item.Parent;
                if (parent != null)
                {
                    item = (BaseTreeViewItem)parent;
                }

                SaveCollection(item);
            }
        }

        protected virtual void ExecuteMoveSelectedTargetToSourceCommand()
        {
            if (!(SelectedTargetItem is BaseTreeViewItem item))
            {
                return;
            }

            var parent = item.Parent;
            if (parent != null)
            {
                item = (BaseTreeViewItem)parent;
            }

            MoveSelectedTargetToSourceAndRefresh(item);
        }

        protected virtual bool CanMoveSelectedSourceToTargetCommand()
        {
            return SelectedSourceItem != null;
        }

        protected virtual bool CanMoveSelectedTargetToSourceCommand()
        {
            return SelectedTargetItem != null;
        }

        public virtual void MoveSelectedSourceToTargetAndRefresh(BaseTreeViewItem itemtoMove)
        {
            MoveSelectedSourceToTarget(itemtoMove);
            DataChanged = true;
            // The neighbour to select is looked up in the sorted source view after the move hook
            // has run. If that hook already removed a top-level item from the view, the lookup
            // returns null.
            RefreshSourceData(GetElementBefore(_sourceDataView, itemtoMove));
            RefreshTargetData(itemtoMove);
        }

        public virtual void MoveSelectedTargetToSourceAndRefresh(BaseTreeViewItem itemToMove)
        {
            MoveSelectedTargetToSource(itemToMove);
            DataChanged = true;
            RefreshSourceData(itemToMove);
            // Here the source refresh selects the moved item itself, and the target refresh gets
            // its former neighbour.
            RefreshTargetData(GetElementBefore(_targetDataView, itemToMove));
        }

        /// <summary>
        /// The base bodies of this hook and the four that follow are empty, so without overrides a
        /// move only sets DataChanged.
        /// </summary>
        protected virtual void MoveSelectedSourceToTarget(BaseTreeViewItem itemtoMove)
        {
        }

        protected virtual void MoveSelectedTargetToSource(BaseTreeViewItem itemToMove)
        {
        }

        protected virtual void RefreshSourceData(BaseTreeViewItem itemToSelect)
        {
        }

        protected virtual void RefreshTargetData(BaseTreeViewItem itemToSelect)
        {
        }

        protected virtual void SaveCollection(BaseTreeViewItem itemToSelect)
        {
        }

        /// <summary>
        /// Picks the item to select once elm leaves: its previous sibling, or the next one when elm
        /// is first. Top-level items use the sorted view's order, and child items use the owner's
        /// Children order.
        /// </summary>
        private BaseTreeViewItem GetElementBefore(CollectionView list, BaseTreeViewItem elm)
        {
            var owner = elm.Parent;
            if (list == null || list.Count == 0)
            {
                return null;
            }

            int pos;
            if (owner == null)
            {
                pos = list.IndexOf(elm);
                // Example with view [A, B, C]: A at 0 gives B and C at 2 gives B; a one-item view,
                // or an item not in the view, gives null.
                if (list.Count > 1 && pos >= 0)
                {
                    return (BaseTreeViewItem)list.GetItemAt(pos == 0 ? 1 : pos - 1);
                }

                return null;
            }

            pos = owner.Children.IndexOf(elm);
            if (owner.Children.Count > 1 && pos >= 0)
            {
                // Example with children [x, y]: x gives y and y gives x; an only child, or one not
                // found, gives the owner itself.
                return (BaseTreeViewItem)owner.Children[pos == 0 ? 1 : pos - 1];
            }

            return (BaseTreeViewItem)owner;
        }

        private void AddCollectionViewSortDescriptions(ref CollectionView collView, IEnumerable<string> sorters)
        {
            if (collView == null || sorters.IsNullOrEmpty())
            {
                return;
            }

            // Each name becomes an ascending SortDescription appended after any already on the
            // view, so earlier names sort first.
            foreach (var sortItem in sorters)
            {
                collView.SortDescriptions.Add(new SortDescription(sortItem, ListSortDirection.Ascending));
            }
        }

        public virtual void DragOver(IDropInfo dropInfo)
        {
            // The default drop handler is reached only for BaseTreeViewItem data moving between
            // two different collections of the same runtime type. A drag inside one pane, or onto
            // a differently typed collection, gets no handler call.
            if (!(dropInfo.Data is BaseTreeViewItem))
            {
                return;
            }

            if (dropInfo.DragInfo.SourceCollection == dropInfo.TargetCollection)
            {
                return;
            }

            if (dropInfo.DragInfo.SourceCollection.GetType() != dropInfo.TargetCollection.GetType())
            {
                return;
            }

            CynoDor.SharedUI.DragDrop.DragDrop.DefaultDropHandler.DragOver(dropInfo);
        }

        /// <summary>
        /// The default drop handler is not called here; the item moves only through the
        /// move-and-refresh methods.
        /// </summary>
        public virtual void Drop(IDropInfo dropInfo)
        {
            if (!(dropInfo.Data is BaseTreeViewItem item))
            {
                return;
            }

            // A dropped child is replaced by its direct parent, as the move commands do. Only
            // top-level SourceData items are checked here. Any other dropped item is treated as
            // coming from the target and moved back to the source.
            var parent = item.Parent;
            if (parent != null)
            {
                item = (BaseTreeViewItem)parent;
            }

            // SourceData is searched directly rather than through its view, so sort order does not
            // affect this check.
            if (SourceData.IndexOf(item) >= 0)
            {
                MoveSelectedSourceToTargetAndRefresh(item);
            }
            else
            {
                MoveSelectedTargetToSourceAndRefresh(item);
            }
        }

        public virtual void FindByLetter(Key keyPressed)
        {
            // Forwards the key to the source navigator; FindByTargetLetter does the same for the
            // target pane.
            LetterNavigator.FindByLetter(keyPressed);
        }

        public virtual void FindByTargetLetter(Key keyPressed)
        {
            TargetLetterNavigator.FindByLetter(keyPressed);
        }
    }
}
