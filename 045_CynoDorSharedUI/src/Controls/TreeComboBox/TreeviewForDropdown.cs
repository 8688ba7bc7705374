/*
 * A tree view whose item containers are made by TreeviewItemForDropdown.CreateItemWithBinding;
 * each container's OnHierarchyMouseUp is re-raised as this control's own event, with the tree as
 * sender.
 */
using System.Windows.Input;

namespace CynoDor.SharedUI.Controls.TreeComboBox
{
    public class TreeviewForDropdown : System.Windows.Controls.TreeView
    {
        public event MouseEventHandler OnHierarchyMouseUp;

        protected override System.Windows.DependencyObject GetContainerForItemOverride()
        {
            var item = TreeviewItemForDropdown.CreateItemWithBinding();
            // Subscribed on every container this tree generates.
            item.OnHierarchyMouseUp += OnChildItemMouseLeftButtonUp;
            return item;
        }

        private void OnChildItemMouseLeftButtonUp(object sender, MouseEventArgs e)
        {
            OnHierarchyMouseUp?.Invoke(this, e);
        }
    }
}
