using System.Collections;
using System.Linq;
using System.Windows;

namespace CynoDor.SharedUI.DragDrop
{
    /// <summary>
    /// Accepts a drop when the target collection is a writable list that can take the dragged
    /// item: copy within the same list is refused, between lists the item is moved.
    /// </summary>
    public class DefaultDropHandler : IDropTarget
    {
        public virtual void DragOver(IDropInfo dropInfo)
        {
            if (CanAcceptData(dropInfo))
            {
                dropInfo.Effects = DragDropEffects.Move;
                if (dropInfo.DropTargetAdorner == DropTargetAdorners.None)
                    dropInfo.DropTargetAdorner = DropTargetAdorners.Insert;
            }
        }

        public virtual void Drop(IDropInfo dropInfo)
        {
            if (!CanAcceptData(dropInfo)) return;
            var target = (IList)dropInfo.TargetCollection;
            var insertIndex = dropInfo.InsertIndex;
            if (dropInfo.DragInfo.SourceCollection is IList source && !source.IsReadOnly)
            {
                var index = source.IndexOf(dropInfo.Data);
                if (index >= 0)
                {
                    source.RemoveAt(index);
                    if (ReferenceEquals(source, target) && index < insertIndex) insertIndex--;
                }
            }
            insertIndex = System.Math.Max(0, System.Math.Min(insertIndex, target.Count));
            target.Insert(insertIndex, dropInfo.Data);
        }

        public static bool CanAcceptData(IDropInfo dropInfo)
        {
            if (dropInfo?.Data == null || dropInfo.DragInfo == null) return false;
            if (!(dropInfo.TargetCollection is IList list) || list.IsReadOnly || list.IsFixedSize) return false;
            // The item type of a generic list must take the data.
            var itemType = list.GetType().GetInterfaces()
                .Where(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(System.Collections.Generic.IList<>))
                .Select(i => i.GetGenericArguments()[0]).FirstOrDefault();
            return itemType == null || itemType.IsInstanceOfType(dropInfo.Data);
        }
    }
}
