// Stand-in for Infragistics.Win.UltraWinTree (Infragistics NetAdvantage for WinForms): UltraTree on WinForms' TreeView,
// nodes found by key, a selection of one node (SelectType.Single) or several (Extended: Ctrl+click), AfterSelect
// raised when the user selects. Only the members the project's files use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
    public enum SelectType { None, Single, Extended }

    /// <summary>Settings for the nodes of a tree.</summary>
    public class Override
    {
        public SelectType SelectionType { get; set; } = SelectType.Extended;
    }

    public delegate void AfterNodeSelectEventHandler(object sender, SelectEventArgs e);

    public class SelectEventArgs : EventArgs
    {
        public SelectEventArgs(SelectedNodesCollection newSelections) { NewSelections = newSelections; }

        public SelectedNodesCollection NewSelections { get; }
    }

    public class UltraTree : TreeView, ISupportInitialize
    {
        private TreeNodesCollection _nodes;

        public UltraTree()
        {
            SelectedNodes = new SelectedNodesCollection();
            base.AfterSelect += (s, e) =>
            {
                var node = e.Node as UltraTreeNode;
                if (node == null) return;
                if (Override.SelectionType != SelectType.Extended || (ModifierKeys & Keys.Control) == 0) SelectedNodes.Clear();
                node.Selected = true;
                AfterSelect?.Invoke(this, new SelectEventArgs(new SelectedNodesCollection { node }));
            };
        }

        public new TreeNodesCollection Nodes => _nodes ?? (_nodes = new TreeNodesCollection(base.Nodes));

        public SelectedNodesCollection SelectedNodes { get; }

        public Override Override { get; set; } = new Override();

        public string SettingsKey { get; set; }

        /// <summary>Raised after the user selected a node.</summary>
        public new event AfterNodeSelectEventHandler AfterSelect;

        public UltraTreeNode GetNodeByKey(string key) => base.Nodes.Find(key, true).OfType<UltraTreeNode>().FirstOrDefault();

        void ISupportInitialize.BeginInit() { }

        void ISupportInitialize.EndInit() { }
    }

    public class UltraTreeNode : TreeNode
    {
        private TreeNodesCollection _nodes;
        private bool _selected;

        public UltraTreeNode(string key, string text) : base(text) { Name = key; }

        public string Key => Name;

        public new TreeNodesCollection Nodes => _nodes ?? (_nodes = new TreeNodesCollection(base.Nodes));

        public new UltraTreeNode Parent => base.Parent as UltraTreeNode;

        public bool Expanded
        {
            get => IsExpanded;
            set { if (value) Expand(); else Collapse(); }
        }

        /// <summary>Selected nodes are in the tree's SelectedNodes and drawn highlighted.</summary>
        public bool Selected
        {
            get => _selected;
            set
            {
                if (_selected == value) return;
                _selected = value;
                BackColor = value ? SystemColors.Highlight : Color.Empty;
                ForeColor = value ? SystemColors.HighlightText : Color.Empty;
                var tree = TreeView as UltraTree;
                if (tree == null) return;
                if (value)
                {
                    if (tree.Override.SelectionType == SelectType.Single) tree.SelectedNodes.Clear();
                    tree.SelectedNodes.Items.Add(this);
                }
                else tree.SelectedNodes.Items.Remove(this);
            }
        }
    }

    public class TreeNodesCollection : IEnumerable<UltraTreeNode>
    {
        private readonly TreeNodeCollection _nodes;

        internal TreeNodesCollection(TreeNodeCollection nodes) { _nodes = nodes; }

        public int Count => _nodes.Count;

        public UltraTreeNode this[string key] => _nodes[key] as UltraTreeNode;

        public UltraTreeNode this[int index] => _nodes[index] as UltraTreeNode;

        public UltraTreeNode Add(UltraTreeNode node)
        {
            _nodes.Add(node);
            return node;
        }

        public IEnumerator<UltraTreeNode> GetEnumerator() => _nodes.OfType<UltraTreeNode>().GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class SelectedNodesCollection : IEnumerable<UltraTreeNode>
    {
        internal List<UltraTreeNode> Items { get; } = new List<UltraTreeNode>();

        public int Count => Items.Count;

        public UltraTreeNode this[int index] => Items[index];

        internal void Add(UltraTreeNode node) => Items.Add(node);

        /// <summary>Deselects every node.</summary>
        public void Clear()
        {
            foreach (var node in Items.ToList()) node.Selected = false;
            Items.Clear();
        }

        public IEnumerator<UltraTreeNode> GetEnumerator() => Items.ToList().GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
