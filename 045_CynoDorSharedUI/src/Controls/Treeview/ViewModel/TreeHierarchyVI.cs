using CynoDor.SharedUI.Commands;
using CynoDor.SharedUI.Contracts;

namespace CynoDor.SharedUI.Controls.Treeview.ViewModel
{
    /// <summary>
    /// One step of the path the hierarchy navigator shows; selecting it selects its node.
    /// </summary>
    public class TreeHierarchyVI
    {
        private RelayCommand _selectCommand;

        public TreeHierarchyVI(ITreeHierarchyItem node)
        {
            Node = node;
        }

        public event InfoNotificationHandler BringSelectedNodeIntoView;

        public ITreeHierarchyItem Node { get; }

        public string Name => Node.HierarchyName;

        public RelayCommand SelectCommand => _selectCommand ?? (_selectCommand = new RelayCommand(x =>
        {
            Node.IsSelected = true;
            BringSelectedNodeIntoView?.Invoke();
        }));
    }
}
