// Stand-in for the namespace Infragistics.Win.UltraWinTree (Infragistics NetAdvantage for WinForms): UltraTree as a
// WinForms TreeView with keyed nodes, a selected-nodes list (single or extended selection) and its hit test; only the
// members the CynoDor parts use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
    public enum SelectType { Default, None, Single, SingleAutoDrag, Extended, ExtendedAutoDrag }
    public enum ShowExpansionIndicator { Default, Always, Never, CheckOnDisplay, CheckOnExpand }
    public enum ShowEditorButtons { Default, Always, ActiveAndHotTracked, Never }
    public enum CellClickAction { Default, ActivateCell, EditCell, SelectNodeOnly, ActivateNodeOnly }

    public class Override
    {
        public SelectType SelectionType { get; set; }
        public ShowExpansionIndicator ShowExpansionIndicator { get; set; }
        public ShowEditorButtons ShowEditorButtons { get; set; }
        public CellClickAction CellClickAction { get; set; }
        public DefaultableBoolean AllowCopy { get; set; }
        public DefaultableBoolean AllowCut { get; set; }
        public DefaultableBoolean AllowPaste { get; set; }
        public DefaultableBoolean AllowDelete { get; set; }
    }

    public class NodeClientAreaUIElement : UIElement { public NodeClientAreaUIElement(UltraTreeNode node) : base(null, node) { } }
    public class ExpansionIndicatorUIElement : UIElement { public ExpansionIndicatorUIElement(UltraTreeNode node) : base(null, node) { } }

    public class UltraTreeNode : TreeNode
    {
        // the record card (025/027)
        public void BringIntoView(bool includeChildren) => EnsureVisible();
        // the record card (025/027)
        public bool Visible { get; set; } = true;
        public UltraTreeNode() { }
        public UltraTreeNode(string key, string text) : base(text) { Name = key; }

        public string Key { get => Name; set => Name = value; }
        public new TreeNodesCollection Nodes => new TreeNodesCollection(base.Nodes);
        public new UltraTreeNode Parent => base.Parent as UltraTreeNode;
        public bool HasNodes => Nodes.Count > 0;
        public bool Expanded { get => IsExpanded; set { if (value) Expand(); else Collapse(); } }
        public void BringIntoView() => EnsureVisible();

        public bool Selected
        {
            get => (TreeView as UltraTree)?.SelectedNodes.Contains(this) == true;
            set
            {
                if (!(TreeView is UltraTree tree)) return;
                if (value) tree.Select(this, tree.Override.SelectionType == SelectType.Extended || tree.Override.SelectionType == SelectType.ExtendedAutoDrag);
                else tree.SelectedNodes.Remove(this);
            }
        }
    }

    public class SelectedNodesCollection : IEnumerable<UltraTreeNode>
    {
        private readonly List<UltraTreeNode> _nodes = new List<UltraTreeNode>();
        public int Count => _nodes.Count;
        public UltraTreeNode this[int index] => _nodes[index];
        public bool Contains(UltraTreeNode node) => _nodes.Contains(node);
        public void Clear() { _nodes.Clear(); }
        internal void Add(UltraTreeNode node) { if (!_nodes.Contains(node)) _nodes.Add(node); }
        internal void Remove(UltraTreeNode node) => _nodes.Remove(node);
        public IEnumerator<UltraTreeNode> GetEnumerator() => _nodes.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>The nodes of a tree or a node, found by key or position.</summary>
    public class TreeNodesCollection : IEnumerable<UltraTreeNode>
    {
        private readonly TreeNodeCollection _nodes;
        internal TreeNodesCollection(TreeNodeCollection nodes) { _nodes = nodes; }
        public int Count => _nodes.Count;
        public UltraTreeNode this[string key] => _nodes[key] as UltraTreeNode;
        public UltraTreeNode this[int index] => _nodes[index] as UltraTreeNode;
        public UltraTreeNode Add(UltraTreeNode node) { _nodes.Add(node); return node; }
        public UltraTreeNode Add(string key, string text) => Add(new UltraTreeNode(key, text));
        public void Clear() => _nodes.Clear();
        public IEnumerator<UltraTreeNode> GetEnumerator() => _nodes.OfType<UltraTreeNode>().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class SelectEventArgs : EventArgs
    {
        public SelectEventArgs(SelectedNodesCollection newSelections) { NewSelections = newSelections; }
        public SelectedNodesCollection NewSelections { get; }
    }

    public class UltraTree : TreeView, System.ComponentModel.ISupportInitialize
    {
        // the record card (025/027)
        public Appearance Appearance { get; set; } = new Appearance();
        public UltraTree()
        {
            HideSelection = false;
            UIElement = new UIElement(HitTestElement);
        }

        public new TreeNodesCollection Nodes => new TreeNodesCollection(base.Nodes);
        public Override Override { get; set; } = new Override();
        public string SettingsKey { get; set; }
        void System.ComponentModel.ISupportInitialize.BeginInit() { }
        void System.ComponentModel.ISupportInitialize.EndInit() { }
        public SelectedNodesCollection SelectedNodes { get; } = new SelectedNodesCollection();
        public UIElement UIElement { get; }
        public new event EventHandler<SelectEventArgs> AfterSelect;

        public UltraTreeNode ActiveNode
        {
            get => SelectedNode as UltraTreeNode;
            set => SelectedNode = value;
        }

        public UltraTreeNode GetNodeByKey(string key) => base.Nodes.Find(key, true).OfType<UltraTreeNode>().FirstOrDefault();

        /// <summary>Selects the node; with extend it joins the present selection (toggled when already in).</summary>
        internal void Select(UltraTreeNode node, bool extend)
        {
            if (!extend) SelectedNodes.Clear();
            if (extend && SelectedNodes.Contains(node)) SelectedNodes.Remove(node);
            else SelectedNodes.Add(node);
            if (SelectedNode != node) SelectedNode = node;
            Invalidate();
            var newSelection = new SelectedNodesCollection();
            foreach (var n in SelectedNodes) newSelection.Add(n);
            AfterSelect?.Invoke(this, new SelectEventArgs(newSelection));
        }

        protected override void OnNodeMouseClick(TreeNodeMouseClickEventArgs e)
        {
            base.OnNodeMouseClick(e);
            var extended = Override.SelectionType == SelectType.Extended || Override.SelectionType == SelectType.ExtendedAutoDrag;
            if (e.Node is UltraTreeNode node && e.Button == MouseButtons.Left && Override.SelectionType != SelectType.None)
                Select(node, extended && (ModifierKeys & Keys.Control) != 0);
        }

        private UIElement HitTestElement(Point pt)
        {
            var hit = HitTest(pt);
            if (!(hit.Node is UltraTreeNode node)) return null;
            if (hit.Location == TreeViewHitTestLocations.PlusMinus) return new ExpansionIndicatorUIElement(node);
            return new UIElement(null, node) { Parent = new NodeClientAreaUIElement(node) };
        }
    }
}
