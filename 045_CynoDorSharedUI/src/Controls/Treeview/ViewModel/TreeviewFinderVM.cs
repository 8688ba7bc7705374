/*
 * Finds and filters nodes of a tree of view models by a text pattern that is tested with a
 * pluggable match predicate. In search mode the find commands make one depth-first pass over the
 * tree. That pass numbers every node, stores the numbers in two lookup maps and keeps an ascending
 * list of the numbers of matching nodes. Moving through that list selects and expands each hit. In
 * filter mode a separate pass hides nodes that do not match and have no visible child. Changing
 * Filter or calling ClearResult drops the result list and the maps, so the next command rebuilds
 * them. Each pattern that produced results is recorded in a history that is merged after the
 * suggestions into one list of entries.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using Caliburn.Micro;
using CynoDor.SharedUI.Commands;
using CynoDor.SharedUI.Contracts;
using CynoDor.SharedUI.Controls.Treeview.BL;
using CynoDor.Extensions;
using CynoDor.SharedUI.Extensions;
using CynoDor.SharedUI.ViewModel;

namespace CynoDor.SharedUI.Controls.Treeview.ViewModel
{
    public class TreeviewFinderVM : TreeviewSearchBase<TreeViewItemViewModel>
    {
        /// <summary>
        /// The match test that every search and filter pass calls with a node and the current
        /// Filter text.
        /// </summary>
        private TreeViewItemCheckerHandler _realItemCompliesFilterFunction;
        private string _filter;
        private TreeViewFinderMode _mode;
        private ObservableCollection<string> _searchSuggestions;
        private LastUsedCollection<LastUsedSearchEntry> _searchHistory;
        private ObservableCollection<string> _searchEntries;
        /// <summary>
        /// Traversal numbers of matching nodes in ascending order. Null means the list has not been
        /// built for the current Filter, while an empty list means it was built and nothing
        /// matched.
        /// </summary>
        private List<int> _resultIndexes;
        /// <summary>
        /// Position within _resultIndexes of the current hit, or -1 when no hit has been chosen
        /// since the result set was last reset.
        /// </summary>
        private int _indexInResultSet = -1;
        /// <summary>
        /// Maps traversal number to node, and the field below maps node to number. Both are filled
        /// by each full pass and emptied by ClearLists, which lets commands and the selection
        /// handler convert between nodes and numbers.
        /// </summary>
        private Dictionary<int, TreeViewItemViewModel> _allNodes;
        private Dictionary<TreeViewItemViewModel, int> _nodeindexByNode;
        /// <summary>
        /// Traversal number of the tree's selected node, or -1 when nothing is selected or the last
        /// pass did not number that node.
        /// </summary>
        private int _indexOfSelectedNode = -1;

        public TreeviewFinderVM()
        {   
            // Listens to its own notifications, so that a change of the base class's SelectedNode
            // updates IndexOfSelectedNode.
            PropertyChanged += TreeviewFinderVM_PropertyChanged;
        }

        public TreeViewItemCheckerHandler ItemCompliesFilterFunction
        {
            get
            {
                return _realItemCompliesFilterFunction;
            }
            set
            {
                // Whether each command can run depends on the predicate, so every command is
                // announced again when it changes.
                if (Equals(_realItemCompliesFilterFunction, value)) return;
                _realItemCompliesFilterFunction = value;
                RaisePropertyChanged(() => FindFirstCommand);
                RaisePropertyChanged(() => FindPreviousCommand);
                RaisePropertyChanged(() => FindNextCommand);
                RaisePropertyChanged(() => FindLastCommand);
                RaisePropertyChanged(() => ClearFilterCommand);
                RaisePropertyChanged(() => ItemCompliesFilterFunction);
            }
        }

        public string Filter
        {
            get { return _filter; }
            set
            {
                if (string.Equals(_filter, value, StringComparison.Ordinal)) return;
                _filter = value;
                RaisePropertyChanged(() => FindFirstCommand);
                RaisePropertyChanged(() => FindPreviousCommand);
                RaisePropertyChanged(() => FindNextCommand);
                RaisePropertyChanged(() => FindLastCommand);
                RaisePropertyChanged(() => Filter);

                // Dropping the result list makes the next find command rebuild it, because
                // SetResultSet only recomputes when ResultIndexes is null.
                ResultIndexes = null;
                IndexInResultSet = -1;

                RaisePropertyChanged(() => ClearFilterCommand);

                // ClearResult also empties the node maps, so numbers from the old pattern are
                // never used with the new one.
                ClearResult();
            }
        }

        public string StatusInfo
        {
            get
            {
                // Null until something has been searched, so the status text stays blank rather
                // than showing a zero count.
                if (ResultIndexes == null)
                    return string.Empty;
                // With zero or one hit only the count is shown. With more hits it shows the
                // 1-based position and the total: the third of five hits has IndexInResultSet 2
                // and is formatted as 3 and 5.
                return ResultIndexes.Count <= 1 ?
                    string.Format(Resources.UiResource.ResultMessage01, ResultIndexes.Count) :
                    string.Format(Resources.UiResource.ResultMessage2, IndexInResultSet + 1, ResultIndexes.Count);
            }
        }

        public TreeViewFinderMode Mode
        {
            get { return _mode; }
            set
            {
                if (_mode == value) return;
                _mode = value;
                RaisePropertyChanged(() => FindFirstCommand);
                RaisePropertyChanged(() => FindPreviousCommand);
                RaisePropertyChanged(() => FindNextCommand);
                RaisePropertyChanged(() => FindLastCommand);
                RaisePropertyChanged(() => ClearFilterCommand);
                RaisePropertyChanged(() => UsingListSearch);
                RaisePropertyChanged(() => Mode);
                RaisePropertyChanged(() => InFilterMode);
                RaisePropertyChanged(() => InSearchMode);
            }
        }

        public ObservableCollection<string> SearchSuggestions
        {
            get
            {
                // Created on first read, so callers never get null.
                if (_searchSuggestions == null)
                    _searchSuggestions = new ObservableCollection<string>();
                return _searchSuggestions;
            }
            set
            {
                if (Equals(SearchSuggestions, value)) return;
                _searchSuggestions = value;
                RaisePropertyChanged(() => SearchSuggestions);
                // Clearing the cached entries makes the SearchEntries getter rebuild them from the
                // new suggestions and the current history.
                SearchEntries = null;
                RaisePropertyChanged(() => SearchHistory);
                RaisePropertyChanged(() => SearchEntries);
                RaisePropertyChanged(() => FindFirstCommand);
                RaisePropertyChanged(() => FindPreviousCommand);
                RaisePropertyChanged(() => FindNextCommand);
                RaisePropertyChanged(() => FindLastCommand);
                RaisePropertyChanged(() => ClearFilterCommand);
            }
        }

        public LastUsedCollection<LastUsedSearchEntry> SearchHistory
        {
            get
            {
                if (_searchHistory == null)
                {
                    // Created on first read and hooked up, so that entries added to or removed
                    // from the history are copied into SearchEntries.
                    _searchHistory = new LastUsedCollection<LastUsedSearchEntry>(9);
                    _searchHistory.CollectionChanged += SearchHistory_CollectionChanged;
                }
                return _searchHistory;
            }
            set
            {
                if (Equals(SearchHistory, value)) return;
                _searchHistory = value;
                // A collection assigned from outside is hooked up in the same way as the one
                // created on first read.
                _searchHistory.CollectionChanged += SearchHistory_CollectionChanged;
                SearchEntries = null;
                RaisePropertyChanged(() => SearchHistory);
                RaisePropertyChanged(() => SearchEntries);
                RaisePropertyChanged(() => FindFirstCommand);
                RaisePropertyChanged(() => FindPreviousCommand);
                RaisePropertyChanged(() => FindNextCommand);
                RaisePropertyChanged(() => FindLastCommand);
                RaisePropertyChanged(() => ClearFilterCommand);
            }
        }

        public ObservableCollection<string> SearchEntries
        {
            get
            {
                // Built on first read as the suggestions followed by the history names. Union
                // drops duplicates, so a name found in both lists appears once, at its place among
                // the suggestions. After that, SearchHistory_CollectionChanged keeps the list up
                // to date one change at a time.
                return _searchEntries ?? (_searchEntries = new ObservableCollection<string>(SearchSuggestions.Union(SearchHistory.Names)));
            }
            set
            {
                if (Equals(SearchEntries, value)) return;
                _searchEntries = value;
                RaisePropertyChanged(() => SearchEntries);
                RaisePropertyChanged(() => SearchHistory);
                RaisePropertyChanged(() => FindFirstCommand);
                RaisePropertyChanged(() => FindPreviousCommand);
                RaisePropertyChanged(() => FindNextCommand);
                RaisePropertyChanged(() => FindLastCommand);
                RaisePropertyChanged(() => ClearFilterCommand);
            }
        }

        public bool InFilterMode
        {
            get
            {
                return Mode == TreeViewFinderMode.Filter;
            }
        }

        public bool InSearchMode
        {
            get
            {
                return Mode == TreeViewFinderMode.Search;
            }
        }

        public bool UsingListSearch
        {
            get
            {
                // The list of hits is only used when scanning loaded items; the lazy-loading
                // strategy searches through the base class's FindNext instead.
                return InSearchMode && Strategy == ScanStrategy.ScanOnlyLoadedItems;
            }
        }

        public string SelectedSuggestion
        {
            get
            {
                // Always returns an empty string. As a result the equality check below only
                // ignores empty input, and choosing the same suggestion twice in a row still runs
                // the search again.
                return string.Empty;
            }
            set
            {
                if (string.Equals(SelectedSuggestion, value, StringComparison.Ordinal)) return;
                if (value.IsNotEmpty())
                {
                    // Setting Filter resets the result set first, so ApplyPattern works on the new
                    // text.
                    Filter = value;
                    if (Filter.IsNotEmpty())
                    {
                        ApplyPattern();
                    }
                }
                RaisePropertyChanged(() => SelectedSuggestion);
            }
        }

        /// <summary>
        /// Every change announces the commands and StatusInfo again, because whether the commands
        /// can run and what the status shows are read from this list.
        /// </summary>
        protected List<int> ResultIndexes
        {
            get { return _resultIndexes; }
            set
            {
                if (Equals(ResultIndexes, value)) return;
                _resultIndexes = value;
                RaisePropertyChanged(() => StatusInfo);
                RaisePropertyChanged(() => FindFirstCommand);
                RaisePropertyChanged(() => FindPreviousCommand);
                RaisePropertyChanged(() => FindNextCommand);
                RaisePropertyChanged(() => FindLastCommand);
                RaisePropertyChanged(() => ResultIndexes);
            }
        }

        protected int IndexInResultSet
        {
            get { return _indexInResultSet; }
            set
            {
                if (_indexInResultSet == value) return;
                _indexInResultSet = value;
                RaisePropertyChanged(() => StatusInfo);
                RaisePropertyChanged(() => FindFirstCommand);
                RaisePropertyChanged(() => FindPreviousCommand);
                RaisePropertyChanged(() => FindNextCommand);
                RaisePropertyChanged(() => FindLastCommand);
                RaisePropertyChanged(() => IndexInResultSet);
            }
        }

        /// <summary>
        /// Created on first read; ClearLists empties it, and it is refilled during a pass.
        /// </summary>
        protected Dictionary<int, TreeViewItemViewModel> AllNodes
        {
            get
            {
                return _allNodes ?? (_allNodes = new Dictionary<int, TreeViewItemViewModel>());
            }
        }

        protected Dictionary<TreeViewItemViewModel, int> NodeindexByNode
        {
            get
            {
                return _nodeindexByNode ?? (_nodeindexByNode = new Dictionary<TreeViewItemViewModel, int>());
            }
        }

        protected int IndexOfSelectedNode
        {
            get { return _indexOfSelectedNode; }
            set
            {
                if (_indexOfSelectedNode == value) return;
                _indexOfSelectedNode = value;
                RaisePropertyChanged(() => FindFirstCommand);
                RaisePropertyChanged(() => FindPreviousCommand);
                RaisePropertyChanged(() => FindNextCommand);
                RaisePropertyChanged(() => FindLastCommand);
                RaisePropertyChanged(() => IndexOfSelectedNode);
            }
        }

        #region commands

        #region find first

        private ViewModelCommand<TreeviewFinderVM> _findFirstCommand;
        public ViewModelCommand<TreeviewFinderVM> FindFirstCommand
        {
            get
            {
                return _findFirstCommand ?? (
                    _findFirstCommand = new ViewModelCommand<TreeviewFinderVM>(this,
                        x => CanExecuteFindFirst(),
                        x => ExecuteFindFirst()));
            }
        }

        private bool CanExecuteFindFirst()
        {
            // Can run when there are hits and either the current hit comes after the first one or
            // the selected node lies after the first hit. It can also run when no hits have been
            // computed yet but a pattern is set. In all cases it needs the ScanOnlyLoadedItems
            // strategy.
            var canExec1 = ResultIndexes != null && ResultIndexes.Count > 0 && (IndexInResultSet > 0 || IndexOfSelectedNode > ResultIndexes[0]);
            var canExec2 = ResultIndexes == null && Filter.IsNotEmpty();
            return (canExec1 || canExec2) && Strategy == ScanStrategy.ScanOnlyLoadedItems;
        }

        private void ExecuteFindFirst()
        {
            try
            {
                // Builds the result set only if Filter changed since the last search.
                SetResultSet();

                // Does nothing without a pattern, without hits, or when the first hit is already
                // current.
                if (Filter.IsEmpty() || IndexInResultSet == 0 || ResultIndexes.Count ==0) return;
                IndexInResultSet = 0;
                SelectCurrentItemFound();
            }
            catch (Exception)
            {
            }
        }
        #endregion

        #region find previous

        private ViewModelCommand<TreeviewFinderVM> _findPreviousCommand;
        public ViewModelCommand<TreeviewFinderVM> FindPreviousCommand
        {
            get
            {
                return _findPreviousCommand ?? (
                    _findPreviousCommand = new ViewModelCommand<TreeviewFinderVM>(this,
                        x => CanExecuteFindPrevious(),
                        x => ExecuteFindPrevious()));
            }
        }

        private bool CanExecuteFindPrevious()
        {
            // Uses the same condition as FindFirst.
            var canExec1 = ResultIndexes != null && ResultIndexes.Count > 0 && (IndexInResultSet > 0 || IndexOfSelectedNode > ResultIndexes[0]);
            var canExec2 = ResultIndexes == null && Filter.IsNotEmpty();
            return (canExec1 || canExec2) && Strategy == ScanStrategy.ScanOnlyLoadedItems;
        }

        private void ExecuteFindPrevious()
        {
            try
            {
                SetResultSet();

                if (Filter.IsEmpty() || IndexInResultSet == 0) return;
                int target;
                // Picks the nearest hit before the selected node and wraps to the last hit when
                // none comes before it or nothing is selected. With hits [1, 3, 7], selecting node
                // 3 gives target 1, and selecting node 1 gives target 7.
                if (IndexOfSelectedNode == -1)
                    target = ResultIndexes.Last();
                else
                {
                    var temp = ResultIndexes.Where(i => i < IndexOfSelectedNode);
                    target = temp.Any() ? temp.Last() : ResultIndexes.Last();
                }
                // The target was taken from ResultIndexes, so IndexOf always finds it.
                IndexInResultSet = ResultIndexes.IndexOf(target);
                SelectCurrentItemFound();
            }
            catch (Exception)
            {
            }
        }
        #endregion

        #region find next

        private ViewModelCommand<TreeviewFinderVM> _findNextCommand;
        public ViewModelCommand<TreeviewFinderVM> FindNextCommand
        {
            get
            {
                return _findNextCommand ?? (
                    _findNextCommand = new ViewModelCommand<TreeviewFinderVM>(this,
                        x => CanExecuteFindNext(),
                        x => ExecuteFindNext()));
            }
        }

        private bool CanExecuteFindNext()
        {
            // Can run when a later hit exists or the selection lies before the last hit, or when
            // hits are not yet computed but a pattern is set. There is no strategy check, because
            // ExecuteFindNext also handles lazy loading.
            var canExec1 = ResultIndexes != null && ResultIndexes.Count > 0 &&
                (IndexInResultSet < ResultIndexes.Count - 1 || IndexOfSelectedNode < ResultIndexes[ResultIndexes.Count - 1]);
            var canExec2 = ResultIndexes == null && Filter.IsNotEmpty();
            return canExec1 || canExec2;
        }

        private void ExecuteFindNext()
        {
            try
            {
                switch(Strategy)
                {
                    case ScanStrategy.ScanOnlyLoadedItems:
                    {
                        SetResultSet();

                        if (Filter.IsEmpty() || ResultIndexes.Count == 0) return;
                        int target;
                        // Picks the nearest hit after the selected node and wraps to the first
                        // hit. With hits [1, 3, 7], selecting node 3 gives target 7 at
                        // IndexInResultSet 2, and selecting node 7 gives target 1.
                        if (IndexOfSelectedNode == -1)
                            target = ResultIndexes.First();
                        else
                        {
                            var temp = ResultIndexes.Where(i => i > IndexOfSelectedNode);
                            target = temp.Any() ? temp.First() : ResultIndexes.First();
                        }
                        IndexInResultSet = ResultIndexes.IndexOf(target);
                        SelectCurrentItemFound();
                        break;
                    }

                    case ScanStrategy.ScanWithLazyLoading:
                    {
                        // Lazy loading searches through the base class, so this path uses neither
                        // ResultIndexes nor the node maps.
                        FindNext(Filter, ItemCompliesFilterFunction);
                        break;
                    }
                }
            }
            catch (Exception)
            {
            }
        }
        #endregion

        #region find last

        private ViewModelCommand<TreeviewFinderVM> _findLastCommand;
        public ViewModelCommand<TreeviewFinderVM> FindLastCommand
        {
            get
            {
                return _findLastCommand ?? (
                    _findLastCommand = new ViewModelCommand<TreeviewFinderVM>(this,
                        x => CanExecuteFindLast(),
                        x => ExecuteFindLast()));
            }
        }

        private bool CanExecuteFindLast()
        {
            var canExec1 = ResultIndexes != null && ResultIndexes.Count > 0 &&
                (IndexInResultSet < ResultIndexes.Count - 1 || IndexOfSelectedNode < ResultIndexes[ResultIndexes.Count - 1]);
            var canExec2 = ResultIndexes == null && Filter.IsNotEmpty();
            return (canExec1 || canExec2) && Strategy == ScanStrategy.ScanOnlyLoadedItems;
        }

        private void ExecuteFindLast()
        {
            try
            {
                SetResultSet();

                // Returns when the last hit is already current. With no hits, Count - 1 is -1,
                // which equals the reset IndexInResultSet, so it returns in that case too.
                if (Filter.IsEmpty() || IndexInResultSet == ResultIndexes.Count - 1) return;
                IndexInResultSet = ResultIndexes.Count - 1;
                SelectCurrentItemFound();
            }
            catch (Exception)
            {
            }
        }
        #endregion

        #region clear filter

        private ViewModelCommand<TreeviewFinderVM> _clearFilterCommand;
        public ViewModelCommand<TreeviewFinderVM> ClearFilterCommand
        {
            get
            {
                return _clearFilterCommand ?? (
                    _clearFilterCommand = new ViewModelCommand<TreeviewFinderVM>(this,
                        x => CanExecuteClearFilter(),
                        x => ExecuteClearFilter()));
            }
        }

        public event InfoNotificationHandler FilterCleared;

        private bool CanExecuteClearFilter()
        {
            return Filter.IsNotEmpty();
        }

        private void ExecuteClearFilter()
        {
            try
            {
                // Setting Filter to null already drops the result list; ClearResult then makes
                // sure the maps and the index are reset even if Filter was unchanged.
                Filter = null;

                ClearResult();

                // Listeners are told before filtering runs again.
                if (FilterCleared != null)
                    FilterCleared();

                if (InFilterMode)
                {
                    // Running the filter again with an empty pattern makes every node visible.
                    ApplyFilter();
                }
            }
            catch (Exception)
            {
            }
        }
        #endregion

        #endregion

        private void TreeviewFinderVM_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only selection changes matter here; all other notifications, including the ones this
            // class raises itself, are ignored.
            if (e.PropertyName == "SelectedNode")
            {
                if (SelectedNode == null)
                    IndexOfSelectedNode = -1;
                else
                {
                    // A node the last pass did not number, for example after ClearResult, maps to
                    // -1.
                    if (NodeindexByNode.ContainsKey(SelectedNode))
                        IndexOfSelectedNode = NodeindexByNode[SelectedNode];
                    else
                        IndexOfSelectedNode = -1;
                }
                RaisePropertyChanged(() => FindFirstCommand);
                RaisePropertyChanged(() => FindPreviousCommand);
                RaisePropertyChanged(() => FindNextCommand);
                RaisePropertyChanged(() => FindLastCommand);
            }
        }

        public void ClearResult()
        {
            ClearLists();

            ResultIndexes = null;
            IndexInResultSet = -1;

            // The find commands and the status are only announced again outside filter mode. The
            // setters above still raise their own notifications whenever a value actually changes.
            if (!InFilterMode)
            {
                RaisePropertyChanged(() => FindFirstCommand);
                RaisePropertyChanged(() => FindPreviousCommand);
                RaisePropertyChanged(() => FindNextCommand);
                RaisePropertyChanged(() => FindLastCommand);
                RaisePropertyChanged(() => StatusInfo);
            }
        }

        public void ApplyPattern()
        {
            // Filter mode hides nodes that do not match; search mode moves to the next hit.
            if (Mode == TreeViewFinderMode.Filter)
                ApplyFilter();
            else
            {
                ExecuteFindNext();
            }
        }

        private void ApplyFilter()
        {
            ClearResult();

            var index = 0;
            // Numbering starts at 0 on every pass, so the numbers match the rebuilt node maps.
            ApplyFilter(TreeViewItems, ref index, Filter, ItemCompliesFilterFunction);

            // The pattern is added to the history only if it is not already listed among the
            // suggestions or the history.
            if (Filter.IsNotEmpty() && !SearchEntries.Contains(Filter))
                SearchHistory.Add(new LastUsedSearchEntry(Filter));
        }

        private void SetResultSet()
        {
            // Existing results are reused; the Filter setter and ClearResult set ResultIndexes to
            // null to force a rebuild.
            if (ResultIndexes != null) return;
            ClearResult();

            var index = 0;
            ResultIndexes = GetResultSet(TreeViewItems, ref index, Filter, ItemCompliesFilterFunction);
            if (ResultIndexes.Count == 0)
                RaisePropertyChanged(() => StatusInfo);

            if (Filter.IsNotEmpty() && !SearchEntries.Contains(Filter))
                SearchHistory.Add(new LastUsedSearchEntry(Filter));
        }

        /// <summary>
        /// Numbers nodes in pre-order, so each node gets its number before its children and the
        /// returned list is ascending. For a root A with children B and C, followed by a sibling D,
        /// the numbers are A=0, B=1, C=2, D=3; if B and D match, the result is [1, 3]. With an
        /// empty pattern nothing is numbered and the maps stay empty.
        /// </summary>
        private List<int> GetResultSet(IEnumerable<TreeViewItemViewModel> list, ref int index, string pattern, TreeViewItemCheckerHandler checkingDelegate)
        {
            var resultSet = new List<int>();
            if (pattern.IsNotEmpty())
            {
                foreach (var itemViewModel in list)
                {
                    // Records the selected node's number as a side effect of the pass.
                    if (itemViewModel.IsSelected)
                        IndexOfSelectedNode = index;
                    if (checkingDelegate(itemViewModel, pattern))
                    {
                        resultSet.Add(index);
                    }
                    AllNodes.Add(index, itemViewModel);
                    NodeindexByNode.Add(itemViewModel, index);
                    index++;
                    resultSet.AddRange(GetResultSet(itemViewModel.Children, ref index, pattern, checkingDelegate));
                }
            }
            return resultSet;
        }

        /// <summary>
        /// Numbers nodes in post-order: children are numbered and their visibility settled before
        /// their parent, so the parent can check whether any child stayed visible. For a parent P
        /// with one matching child C, the numbers are C=0 and P=1, and P stays visible because C is
        /// visible.
        /// </summary>
        private void ApplyFilter(IEnumerable<TreeViewItemViewModel> list, ref int index, string pattern, TreeViewItemCheckerHandler checkingDelegate)
        {
            foreach (var itemViewModel in list)
            {
                if (itemViewModel.IsSelected)
                    IndexOfSelectedNode = index;
                ApplyFilter(itemViewModel.Children, ref index, pattern, checkingDelegate);
                // An empty pattern shows every node. Otherwise a node stays visible if it matches
                // or has a visible child.
                itemViewModel.IsVisible = pattern.IsEmpty() || checkingDelegate(itemViewModel, pattern) || itemViewModel.Children.Where(c => c.IsVisible).Any();
                AllNodes.Add(index, itemViewModel);
                NodeindexByNode.Add(itemViewModel, index);
                index++;
            }
        }

        private void ClearLists()
        {
            AllNodes.Clear();
            NodeindexByNode.Clear();
        }

        private void SelectCurrentItemFound()
        {
            // Needs a valid IndexInResultSet and node maps filled by the same pass that built
            // ResultIndexes. The found node is expanded as well as selected.
            AllNodes[ResultIndexes[IndexInResultSet]].IsSelected = true;
            AllNodes[ResultIndexes[IndexInResultSet]].IsExpanded = true;
            RaisePropertyChanged(() => FindFirstCommand);
            RaisePropertyChanged(() => FindPreviousCommand);
            RaisePropertyChanged(() => FindNextCommand);
            RaisePropertyChanged(() => FindLastCommand);
            RaisePropertyChanged(() => StatusInfo);
        }

        private void SearchHistory_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // History entries come after all suggestions, so a position in the history is shifted
            // by the number of suggestions. With 3 suggestions, a history entry added at index 0
            // is inserted at position 3.
            if (e.Action == NotifyCollectionChangedAction.Add & e.NewItems != null)
            {
                foreach (LastUsedSearchEntry item in e.NewItems)
                {
                    var position = e.NewStartingIndex + SearchSuggestions.Count();
                    // A name that is already listed, for example because it is also a suggestion,
                    // is not added a second time.
                    if(!SearchEntries.Contains(item.Name))
                    {
                        // When the computed position is past the end of the list, the name is
                        // appended.
                        if (position < SearchEntries.Count())
                        {
                            SearchEntries.Insert(position, item.Name);
                        }
                        else
                        {
                            SearchEntries.Add(item.Name);
                        }
                    }
                }
            }

            if (e.Action == NotifyCollectionChangedAction.Remove & e.OldItems != null)
            {
                foreach (LastUsedSearchEntry item in e.OldItems)
                {
                    // Removal goes by name, so a suggestion with the same text is removed as well.
                    SearchEntries.Remove(item.Name);
                }
            }
        }
    }
}
