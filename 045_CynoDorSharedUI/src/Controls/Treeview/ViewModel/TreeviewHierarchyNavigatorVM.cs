/*
 * Keeps track of the selected item of a hierarchy, with back and forward history, and builds the
 * chain of items from the root down to the selected one. Selecting directly through SelectedNode
 * pushes the previous item onto the backward stack and clears the forward stack. Back and forward
 * moves shift items between the two stacks and then call SetSelectedNode, which leaves the stacks
 * alone. The chain is cached and rebuilt when it is next read, after the selection changes or the
 * selected item raises ResetSelection. Requests from chain items to bring the selection into view
 * are passed on through this class's own event.
 */
using System.Collections.ObjectModel;
using System.Collections.Generic;
using Caliburn.Micro;
using CynoDor.SharedUI.Commands;
using CynoDor.SharedUI.Contracts;
using CynoDor.SharedUI.ViewModel;
using System;

namespace CynoDor.SharedUI.Controls.Treeview.ViewModel
{
    public class TreeviewHierarchyNavigatorVM : ViewModelBase
    {
        /// <summary>
        /// Items left by direct selection or by forward moves, with the most recent on top.
        /// </summary>
        private readonly Stack<ITreeHierarchyItem> _backwardStack = new Stack<ITreeHierarchyItem>();
        /// <summary>
        /// Items left by backward moves; this stack is emptied whenever an item is selected
        /// directly.
        /// </summary>
        private readonly Stack<ITreeHierarchyItem> _forwardStack = new Stack<ITreeHierarchyItem>();
        private ITreeHierarchyItem _selectedNode;
        private ObservableCollection<TreeHierarchyVI> _hierarchy;
        private ViewModelCommand<TreeviewHierarchyNavigatorVM> _goBackwardsCommand;
        private ViewModelCommand<TreeviewHierarchyNavigatorVM> _goForwardsCommand;

        public event InfoNotificationHandler BringSelectedNodeIntoView;

        public ITreeHierarchyItem SelectedNode
        {
            get { return _selectedNode; }
            set
            {
                // A direct selection starts a new history branch. The previous item goes onto the
                // backward stack and the forward history is discarded; a null previous item is not
                // recorded.
                if (_selectedNode != value)
                {
                    if(_selectedNode != null)
                    {
                        _backwardStack.Push(_selectedNode);
                    }
                    _forwardStack.Clear();
                    SetSelectedNode(value);
                    GoBackwardsCommand.Invalidate();
                    GoForwardsCommand.Invalidate();  
                }
                // These notifications are raised even when the value did not change.
                RaisePropertyChanged(() => Hierarchy);
                RaisePropertyChanged(() => GoBackwardsCommand);
                RaisePropertyChanged(() => GoForwardsCommand);
                RaisePropertyChanged(() => SelectedNode);
            }
        }

        /// <summary>
        /// Changes the selection without touching either stack, so that back and forward moves can
        /// use it as well.
        /// </summary>
        private void SetSelectedNode(ITreeHierarchyItem value)
        {
            if (_selectedNode == value) return;
            _selectedNode = value;
            if (_selectedNode != null)
            {
                // Subscribes, so that a selection reset on the item forces the chain to be
                // rebuilt.
                _selectedNode.ResetSelection += SelectedNode_ResetSelection;
            }
            RaisePropertyChanged(() => SelectedNode);
            // Clearing the cache makes the next read of Hierarchy rebuild the chain for the new
            // item.
            Hierarchy = null;
        }

        public ObservableCollection<TreeHierarchyVI> Hierarchy
        {
            get { return _hierarchy ?? (_hierarchy = GetHierarchy()); }
            private set
            {
                if (Equals(Hierarchy, value)) return;
                _hierarchy = value;
                RaisePropertyChanged(() => Hierarchy);
            }
        }

        #region goBackward

        public ViewModelCommand<TreeviewHierarchyNavigatorVM> GoBackwardsCommand
        {
            get
            {
                return _goBackwardsCommand ?? (
                    _goBackwardsCommand = new ViewModelCommand<TreeviewHierarchyNavigatorVM>(this,
                        x => CanExecuteGoBackwards(),
                        x => ExecuteGoBackwards()));
            }
        }

        private bool CanExecuteGoBackwards()
        {
            return _backwardStack.Count > 0;
        }

        private void ExecuteGoBackwards()
        {
            try
            {
                var n = _backwardStack.Pop();
                // Pushes the node it leaves onto the other stack; no selection is no history entry.
                if (_selectedNode != null)
                {
                    _forwardStack.Push(_selectedNode);
                }
                SetSelectedNode(n);
                // Marks the restored item as selected on the item itself.
                n.IsSelected = true;
                GoBackwardsCommand.Invalidate();
                GoForwardsCommand.Invalidate();
            }
            catch (Exception)
            {
            }
        }
        #endregion
        #region goForward

        public ViewModelCommand<TreeviewHierarchyNavigatorVM> GoForwardsCommand
        {
            get
            {
                return _goForwardsCommand ?? (
                    _goForwardsCommand = new ViewModelCommand<TreeviewHierarchyNavigatorVM>(this,
                        x => CanExecuteGoForwards(),
                        x => ExecuteGoForwards()));
            }
        }

        private bool CanExecuteGoForwards()
        {
            return _forwardStack.Count > 0;
        }

        private void ExecuteGoForwards()
        {
            try
            {
                var n = _forwardStack.Pop();
                // A forward move puts the current item back onto the backward stack.
                _backwardStack.Push(_selectedNode);
                SetSelectedNode(n);
                n.IsSelected = true;
                GoBackwardsCommand.Invalidate();
                GoForwardsCommand.Invalidate();
            }
            catch (Exception)
            {
            }
        }
        #endregion

        /// <summary>
        /// Walks up through HierarchyParent and inserts each item at the front, so the root comes
        /// first. A selected C under B under the root A gives [A, B, C]; with no selection the list
        /// is empty.
        /// </summary>
        private ObservableCollection<TreeHierarchyVI> GetHierarchy()
        {
            var hierarchy = new ObservableCollection<TreeHierarchyVI>();
            var node = SelectedNode;
            while(node != null)
            {
                var vi = new TreeHierarchyVI(node);
                // Each chain item's request is passed on through this class's
                // BringSelectedNodeIntoView event.
                vi.BringSelectedNodeIntoView += Vi_BringSelectedNodeIntoView;
                hierarchy.Insert(0, vi);
                node = node.HierarchyParent;
            }
            return hierarchy;
        }

        private void Vi_BringSelectedNodeIntoView()
        {
            BringSelectedNodeIntoView?.Invoke();
        }

        private void SelectedNode_ResetSelection(object sender, EventArgs e)
        {
            // Drops the cached chain so it is rebuilt on its next read.
            Hierarchy = null;
        }
    }
}
