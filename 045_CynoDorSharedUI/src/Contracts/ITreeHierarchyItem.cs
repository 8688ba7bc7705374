using System;

namespace CynoDor.SharedUI.Contracts
{
    /// <summary>
    /// A node the hierarchy navigator shows as a path from the root to the selected node.
    /// </summary>
    public interface ITreeHierarchyItem
    {
        string HierarchyName { get; }

        bool IsSelected { get; set; }

        ITreeHierarchyItem HierarchyParent { get; }

        /// <summary>
        /// Raised when the node's place in the hierarchy changed, so the shown path is rebuilt.
        /// </summary>
        event EventHandler ResetSelection;
    }
}
