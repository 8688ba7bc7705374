using System;
using System.Windows.Media.Imaging;

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Interface for view items with children
    /// </summary>
    public interface IMiUiParentVI
    {
        /// <summary>
        /// Source for the TreeViewItem image
        /// </summary>
        BitmapImage TreeIconSource { get; }

        /// <summary>
        /// Information for the Editor in TreeView
        /// </summary>
        string NodeInfo { get; }

        /// <summary>
        /// Type of the ui element as string
        /// </summary>
        string TypeAsString { get; }

        /// <summary>
        /// Children 
        /// </summary>
        RibbonChildCollection Children { get; }

        /// <summary>
        /// Test if a dragged item can be dropped into this parent
        /// </summary>
        /// <param name="newChild">Object to test</param>
        /// <returns>True if it is allowed to drag the object into this parent</returns>
        bool CanDrop(MiUiChildVI newChild);
       
        /// <summary>
        /// Add a new child at the specified index
        /// </summary>
        /// <param name="newIndex">Index to insert the new item</param>
        /// <returns>Added child element</returns>
        MiUiBaseVI AddChild(int newIndex);
    }
}
