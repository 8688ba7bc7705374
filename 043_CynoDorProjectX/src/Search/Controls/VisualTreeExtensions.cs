using System.Windows;
using System.Windows.Media;

namespace CynoDor.ProjectX.Search.Controls
{
    /// <summary>
    /// Finds the element of a type at a point of a control (e.g. the DataGridRow under the mouse)
    /// </summary>
    public static class VisualTreeExtensions
    {
        /// <summary>
        /// The element hit at the point, or its nearest visual parent of type T; null if none
        /// </summary>
        public static T TryFindFromPoint<T>(this UIElement reference, Point point) where T : DependencyObject
        {
            var element = reference.InputHitTest(point) as DependencyObject;
            while (element != null && !(element is T))
                element = element is Visual ? VisualTreeHelper.GetParent(element) : LogicalTreeHelper.GetParent(element);
            return element as T;
        }
    }
}
