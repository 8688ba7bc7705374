using System.Collections.Generic;

namespace CynoDor.SharedUI.Contracts
{
    /// <summary>
    /// A node the tree searches (letter navigator, finder) can walk: state, parent and children.
    /// </summary>
    public interface ITreeViewNode
    {
        bool IsVisible { get; set; }

        bool IsExpanded { get; set; }

        bool IsSelected { get; set; }

        ITreeViewNode Parent { get; }

        List<ITreeViewNode> Children { get; }
    }

    /// <summary>
    /// Decides whether a node matches the pattern (letter or filter text).
    /// </summary>
    public delegate bool TreeViewItemCheckerHandler(ITreeViewNode node, string pattern);

    /// <summary>
    /// Notification without arguments (filter cleared, bring the selected node into view).
    /// </summary>
    public delegate void InfoNotificationHandler();

    /// <summary>
    /// Which nodes a tree search walks.
    /// </summary>
    public enum ScanStrategy
    {
        ScanOnlyVisibleItems,
        ScanOnlyLoadedItems,
        ScanWithLazyLoading
    }
}
