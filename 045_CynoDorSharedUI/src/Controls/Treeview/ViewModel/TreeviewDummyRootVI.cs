using System.Collections.Generic;
using System.Linq;
using CynoDor.SharedUI.Contracts;

namespace CynoDor.SharedUI.Controls.Treeview.ViewModel
{
    /// <summary>
    /// Virtual root so the top-level nodes can be scanned like children of one node; Parent is
    /// always null, and IsVisible is false so it never matches itself.
    /// </summary>
    internal class TreeviewDummyRootVI<TNode> : ITreeViewNode
    {
        public TreeviewDummyRootVI(IEnumerable<TNode> nodes)
        {
            // Children is a snapshot; later changes to the source are not reflected.
            Children = nodes.Cast<ITreeViewNode>().ToList();
        }

        public bool IsVisible { get; set; }

        public bool IsExpanded { get; set; }

        public bool IsSelected { get; set; }

        public ITreeViewNode Parent => null;

        public List<ITreeViewNode> Children { get; }
    }
}
