using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;

namespace CynoDor.SharedUI.Controls.TreeComboBox
{
    /// <summary>
    /// Item container of the drop-down tree: bound to the node's IsExpanded/IsSelected, raises
    /// OnHierarchyMouseUp when the mouse is released on it; its children are made the same way.
    /// </summary>
    public class TreeviewItemForDropdown : TreeViewItem
    {
        public event MouseEventHandler OnHierarchyMouseUp;

        public static TreeviewItemForDropdown CreateItemWithBinding()
        {
            var item = new TreeviewItemForDropdown();
            item.SetBinding(IsExpandedProperty, new Binding("IsExpanded") { Mode = BindingMode.TwoWay });
            item.SetBinding(IsSelectedProperty, new Binding("IsSelected") { Mode = BindingMode.TwoWay });
            return item;
        }

        protected override System.Windows.DependencyObject GetContainerForItemOverride()
        {
            var item = CreateItemWithBinding();
            item.OnHierarchyMouseUp += (s, e) => OnHierarchyMouseUp?.Invoke(s, e);
            return item;
        }

        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);
            if (e.Handled) return;
            e.Handled = true;
            OnHierarchyMouseUp?.Invoke(this, e);
        }
    }
}
