/*
 * Base view model for ordered tree nodes, where abstract members supply each node's Order, names
 * and id. The shared methods move or insert a child in Children, then call UpdateChildrenOrder
 * with the order the first child had before the change. Each instance subscribes to its own
 * PropertyChanged, so an IsChecked change runs a checkbox multi-selection shared by all nodes
 * through static state: the root Items, the SelectedItems result, the shift-click anchor and a
 * reentrancy flag. The clicked node's sibling list is found by searching down from Items, so Items
 * must hold the roots for any selection to be recorded.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Security.Cryptography;
using CynoDor.Extensions;
using CynoDor.SharedUI.Extensions;
using System.Windows.Input;

namespace CynoDor.SharedUI.ViewModel
{
    public abstract class BaseTreeViewItem : TreeViewItemViewModel
    {
        /// <summary>
        /// A string of 100 space characters, shared by all nodes.
        /// </summary>
        public static readonly string EmptyItemName = new string(' ', 100);

        public abstract int Order { get; set; }
        public abstract string Name { get; set; }
        public abstract string AliasName { get; set; }
        public abstract Guid Id { get; }
        public abstract int Hierarchy { get; }
        /// <summary>
        /// Receives the order value the list should start from; the move and insert methods pass
        /// the value captured from FirstChildOrder before the change.
        /// </summary>
        public abstract void UpdateChildrenOrder(int firstOrder = 1);

        public BaseTreeViewItem() : this(null, true) { }

        public BaseTreeViewItem(TreeViewItemViewModel parent, bool lazyLoad) : base(parent, lazyLoad)
        {
            // Handling its own event lets every node feed check-state changes into the shared
            // selection logic below.
            PropertyChanged += BaseTreeViewItemPropertyChanged;
        }

        public virtual void Save()
        {
        }

        public virtual string ImgSource => null;

        public virtual bool IsEmptyItem => false;

        /// <summary>
        /// Prefers AliasName, falling back to Name when IsNullOrEmpty reports the alias as empty.
        /// </summary>
        public virtual string ShowName => !AliasName.IsNullOrEmpty() ? AliasName : Name;

        public virtual bool CanChildMoveUp(BaseTreeViewItem item)
        {
            if (item == null || Children == null)
            {
                return false;
            }
            return Children.IndexOf(item) >= 1;
        }

        public virtual bool CanChildMoveDown(BaseTreeViewItem item)
        {
            if (item == null || Children == null)
            {
                return false;
            }
            // The last child and a non-child (IndexOf -1) cannot move down.
            int index = Children.IndexOf(item);
            return index >= 0 && index < Children.Count - 1;
        }

        public virtual int FirstChildOrder
        {
            get
            {
                // Gives -1 for an empty list, and also when Children is null or its first element
                // is not a BaseTreeViewItem; for children with orders 3, 4, 5 it gives 3.
                if (Children != null && Children.Count == 0)
                {
                    return -1;
                }
                return (Children?.First() as BaseTreeViewItem)?.Order ?? -1;
            }
        }

        public virtual void MoveChildUp(BaseTreeViewItem item)
        {
            // The index is read before the check; CanChildMoveUp guarantees it is at least 1, so
            // oldindex - 1 is a valid target.
            int oldindex = Children.IndexOf(item);
            if (CanChildMoveUp(item))
            {
                MoveChild(oldindex, oldindex - 1);
            }
        }

        public virtual void MoveChildDown(BaseTreeViewItem item)
        {
            int oldindex = Children.IndexOf(item);
            if (CanChildMoveDown(item))
            {
                MoveChild(oldindex, oldindex + 1);
            }
        }

        public virtual void MoveChildBefore(BaseTreeViewItem targetItem, BaseTreeViewItem item)
        {
            // The first order is captured before the list changes, because afterwards the first
            // child may be a different item, such as one just inserted whose Order is not yet set.
            var firstOrer = FirstChildOrder;
            Children.MoveBefore(targetItem, item);
            UpdateChildrenOrder(firstOrer);
        }

        public virtual void MoveChildAfter(BaseTreeViewItem targetItem, BaseTreeViewItem item)
        {
            var firstOrer = FirstChildOrder;
            Children.MoveAfter(targetItem, item);
            UpdateChildrenOrder(firstOrer);
        }

        public virtual void MoveChild(int oldindex, int newindex)
        {
            var firstOrer = FirstChildOrder;
            Children.Move(oldindex, newindex);
            UpdateChildrenOrder(firstOrer);
        }

        public virtual void InsertChildBefore(BaseTreeViewItem targetItem, BaseTreeViewItem item)
        {
            // Each insert method expands this node first, then captures the first order and calls
            // UpdateChildrenOrder just like the move methods.
            IsExpanded = true;
            var firstOrer = FirstChildOrder;
            Children.InsertBefore(targetItem, item);
            UpdateChildrenOrder(firstOrer);
        }

        public virtual void InsertChildAfter(BaseTreeViewItem targetItem, BaseTreeViewItem item)
        {
            IsExpanded = true;
            var firstOrer = FirstChildOrder;
            Children.InsertAfter(targetItem, item);
            UpdateChildrenOrder(firstOrer);
        }

        public virtual void InsertChildFirst(BaseTreeViewItem item)
        {
            IsExpanded = true;
            var firstOrer = FirstChildOrder;
            Children.Insert(0, item);
            UpdateChildrenOrder(firstOrer);
        }

        public virtual void InsertChild(BaseTreeViewItem item)
        {
            IsExpanded = true;
            var firstOrer = FirstChildOrder;
            Children.Add(item);
            UpdateChildrenOrder(firstOrer);
        }

        /// <summary>
        /// Unlike the insert and move methods, removal does not call UpdateChildrenOrder.
        /// </summary>
        public virtual void RemoveChild(BaseTreeViewItem item)
        {
            Children.Remove(item);
        }

        public override string ToString()
        {
            return $"{Name} {Order}";
        }

        #region "MahApp multi selecting"

        /// <summary>
        /// Static reentrancy flag: while set, the handler ignores the IsChecked changes it causes
        /// on other nodes.
        /// </summary>
        private static bool _changeSelection = false;
        private static TreeViewItemViewModel _lastSelectedItem = null;
        /// <summary>
        /// Root nodes the sibling-list search starts from; a node not reachable from here yields no
        /// sibling list, so its check changes record nothing.
        /// </summary>
        public static ObservableCollection<TreeViewItemViewModel> Items { get; } = new ObservableCollection<TreeViewItemViewModel>();
        public static ObservableCollection<TreeViewItemViewModel> SelectedItems { get; } = new ObservableCollection<TreeViewItemViewModel>();

        private void BaseTreeViewItemPropertyChanged(object sender, PropertyChangedEventArgs e) {
            try {
                if (!_changeSelection && sender is TreeViewItemViewModel) {
                    TreeViewItemViewModel tvi = (TreeViewItemViewModel)sender;
                    if (e.PropertyName == "IsChecked") {
                        _changeSelection = true;
                        var itemsList = GetItemCollection(Items, tvi);
                        if (itemsList != null) {
                            if (Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift)) {
                                if (_lastSelectedItem != null && itemsList.Contains(_lastSelectedItem)) {
                                    //Select multiple items
                                    int swVal1 = GetItemIndex(_lastSelectedItem, itemsList);
                                    // Both indices come from the same list; GetItemIndex returns
                                    // the last matching position, or 0 when nothing matches.
                                    int swVal2 = GetItemIndex(tvi, itemsList);
                                    if (swVal2 < swVal1) {
                                        // XOR swap so swVal1 holds the lower index: with swVal1 =
                                        // 5 and swVal2 = 2, swVal2 becomes 7, swVal1 becomes 7 ^ 5
                                        // = 2, and swVal2 becomes 7 ^ 2 = 5.
                                        swVal2 = swVal2 ^ swVal1;
                                        swVal1 = swVal2 ^ swVal1;
                                        swVal2 = swVal2 ^ swVal1;
                                    }
                                    // Every sibling is unchecked and SelectedItems is emptied with
                                    // a predicate matching every element, so only the range below
                                    // ends up selected.
                                    foreach (TreeViewItemViewModel tvi1 in itemsList) {
                                        tvi1.IsChecked = false;
                                    }
                                    SelectedItems.RemoveAll(s => { return true; });
                                    // The range is inclusive: anchor at 1 and click at 4 checks
                                    // indices 1, 2, 3 and 4. The anchor itself is not moved, so a
                                    // further shift-click extends from the same node.
                                    for (int start = swVal1; start <= swVal2; start++) {
                                        itemsList[start].IsChecked = true;
                                        SelectedItems.Add(itemsList[start]);
                                    }
                                    tvi.IsSelected = true;
                                }
                                else {
                                    // A shift-click with no anchor among the siblings records the
                                    // clicked item as the anchor and as its own selection.
                                    _lastSelectedItem = tvi; //First item
                                    if (tvi.IsChecked) SelectedItems.Add(tvi); else SelectedItems.Remove(tvi);
                                }
                            } else {
                                //Select single items
                                if (tvi.IsChecked) {
                                    _lastSelectedItem = tvi;
                                    SelectedItems.Add(tvi);
                                } else {
                                    SelectedItems.Remove(tvi);
                                    // The anchor is cleared only when no sibling is left checked.
                                    bool itemFound = false;
                                    foreach (TreeViewItemViewModel testTvi1 in itemsList.Where(testTvi1 => testTvi1.IsChecked)) {
                                        itemFound = true;
                                    }
                                    if (!itemFound)
                                        _lastSelectedItem = null;
                                }
                                tvi.IsSelected = true;
                            }
                        }
                        // The flag is reset after normal handling and, in the catch, after any
                        // exception, so later check changes are still processed.
                        _changeSelection = false;
                    }
                }
            } catch (Exception) {
                _changeSelection = false;
            }
        }

        private int GetItemIndex(TreeViewItemViewModel sp, ObservableCollection<TreeViewItemViewModel> itemsList) {
            int idx = 0;
            for (int swIndex = 0; swIndex <= itemsList.Count - 1; swIndex++) {
                if (sp == itemsList[swIndex])
                    idx = swIndex;
            }
            return idx;
        }

        private ObservableCollection<TreeViewItemViewModel> GetItemCollection(ObservableCollection<TreeViewItemViewModel> observableColl, TreeViewItemViewModel tvi) {
            List<TreeViewItemViewModel> list = observableColl.Where(it => it == tvi).ToList();
            if (list.Count > 0) {
                TreeViewItemViewModel parent = list[0];
                try {
                    return parent.Parent.Children;
                } catch (Exception) {
                    // For a top-level node whose Parent is null, the access above throws and the
                    // root Items collection serves as its sibling list.
                    return Items;
                }
            } else {
                // Otherwise recurses into each node that has children and returns the first nested
                // result that is not null; for node C under root A, Items misses C and A.Children
                // finds it. When no branch holds the node, the result is null.
                foreach (TreeViewItemViewModel singleItem1 in observableColl.Where(singleItem1 => singleItem1.Children != null).Where(singleItem1 => singleItem1.Children.Count > 0).Where(singleItem1 => GetItemCollection(singleItem1.Children, tvi) != null))
                    return GetItemCollection(singleItem1.Children, tvi);
                return null;
            }
        }

        #endregion
    }
}
