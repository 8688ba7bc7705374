/*
 * Finds the next node after the current selection that a caller-supplied check accepts. It walks
 * the tree depth-first, then moves on to the later siblings of each ancestor, then wraps around to
 * the start. FindNext is the entry point: it starts from SelectedNode, or from the first root when
 * nothing is selected, then marks the hit as selected and expands its parent. Strategy decides
 * whether collapsed subtrees are searched and whether lazily loaded items are expanded during the
 * scan. A lazily built dummy root over TreeViewItems lets top-level nodes, which have no Parent,
 * be walked like siblings.
 */
using System.Collections.Generic;
using System.Linq;
using CynoDor.SharedUI.Contracts;
using CynoDor.SharedUI.Controls.Treeview.BL;
using CynoDor.Extensions;
using CynoDor.SharedUI.Extensions;
using CynoDor.SharedUI.ViewModel;

namespace CynoDor.SharedUI.Controls.Treeview.ViewModel
{
    public class TreeviewSearchBase<TNode> : ViewModelBase where TNode : ITreeViewNode
    {
        private ScanStrategy _strategy;
        private IEnumerable<TNode> _treeviewItems;
        private TNode _selectedNode;
        private TreeviewDummyRootVI<TNode> _dummyRoot;

        public ScanStrategy Strategy
        {
            get { return _strategy; }
            set
            {
                if (_strategy == value) return;
                _strategy = value;
                RaisePropertyChanged(nameof(DoScanCollapsedNodes));
                RaisePropertyChanged(nameof(Strategy));
            }
        }

        public IEnumerable<TNode> TreeViewItems
        {
            get { return _treeviewItems; }
            set
            {
                if (Equals(TreeViewItems, value)) return;
                _treeviewItems = value;
                // The dummy root is built from the old collection, so it is dropped here and
                // rebuilt from the new items on next access.
                _dummyRoot = null;
                RaisePropertyChanged(nameof(DummyRoot));
                RaisePropertyChanged(nameof(TreeViewItems));
            }
        }

        public TNode SelectedNode
        {
            get { return _selectedNode; }
            set
            {
                if (Equals(_selectedNode, value)) return;
                _selectedNode = value;
                RaisePropertyChanged(nameof(SelectedNode));
            }
        }

        /// <summary>
        /// With ScanOnlyVisibleItems this is false, so only expanded subtrees are descended.
        /// </summary>
        protected bool DoScanCollapsedNodes => Strategy == ScanStrategy.ScanWithLazyLoading || Strategy == ScanStrategy.ScanOnlyLoadedItems;

        private TreeviewDummyRootVI<TNode> DummyRoot
        {
            get
            {
                if (_dummyRoot == null)
                {
                    _dummyRoot = new TreeviewDummyRootVI<TNode>(TreeViewItems);
                }
                return _dummyRoot;
            }
        }

        protected void FindNext(string pattern, TreeViewItemCheckerHandler checkingDelegate)
        {
            // With nothing selected, the first root becomes the start and is itself tested;
            // otherwise the selected node is skipped, so repeated searches advance past it.
            bool isRootNode = (SelectedNode == null);
            if (SelectedNode == null)
            {
                SelectedNode = TreeViewItems.FirstOrDefault();
            }
            if (SelectedNode == null) return;

            ITreeViewNode foundNode = FindNextRecursively(SelectedNode, 0, isRootNode, true, pattern, checkingDelegate);
            if (foundNode != null)
            {
                if (foundNode.Parent != null)
                {
                    foundNode.Parent.IsExpanded = true;
                }
                foundNode.IsSelected = true;
            }
        }

        private ITreeViewNode FindNextRecursively(ITreeViewNode startNode, int startChildIndex, bool checkStartNode, bool scanAbove, string pattern, TreeViewItemCheckerHandler checkingDelegate)
        {
            // A node that is not visible is never matched, but its children may still be scanned.
            if (checkStartNode && startNode.IsVisible && checkingDelegate(startNode, pattern))
            {
                return startNode;
            }

            // The previous IsExpanded value is read first and written back afterwards, so an item
            // with a dummy child is expanded only for that setter call and its shown state is left
            // unchanged.
            if ((Strategy == ScanStrategy.ScanWithLazyLoading) && (startNode is TreeViewItemViewModel))
            {
                var item = startNode as TreeViewItemViewModel;
                bool isExpanded = item.IsExpanded;
                if (item.HasDummyChild)
                {
                    item.IsExpanded = true;
                }
                item.IsExpanded = isExpanded;
            }

            if (DoScanCollapsedNodes || startNode.IsExpanded || (startNode is TreeviewDummyRootVI<TreeViewItemViewModel>))
            {
                for (int i = startChildIndex; i < startNode.Children.Count; i++)
                {
                    ITreeViewNode node = FindNextRecursively(startNode.Children[i], 0, true, false, pattern, checkingDelegate);
                    if (node != null) return node;
                }
            }

            // Continue in the parent just after this node, so the earlier siblings already passed
            // are not revisited until wrap-around.
            if (startNode.Parent != null && scanAbove)
            {
                int indexInParent = startNode.Parent.Children.IndexOf(startNode);
                ITreeViewNode node = FindNextRecursively(startNode.Parent, indexInParent + 1, false, true, pattern, checkingDelegate);
                if (node != null) return node;
            }
            else if (DummyRoot.Children.Contains(startNode) && scanAbove)
            {
                // Top-level nodes have no Parent, so their index in the dummy root stands in for
                // the index in a parent.
                int indexInParent = DummyRoot.Children.IndexOf(startNode);
                ITreeViewNode node = FindNextRecursively(DummyRoot, indexInParent + 1, false, true, pattern, checkingDelegate);
                if (node != null) return node;
            }

            if (scanAbove)
            {
                // Wrap-around rescans from the first root. For example, with roots [A, B] and A
                // selected, A's children and then B are searched first, and A itself can match
                // only here.
                ITreeViewNode node = FindNextRecursively(DummyRoot, 0, true, false, pattern, checkingDelegate);
                if (node != null) return node;
            }

            return default(TNode);
        }
    }
}
