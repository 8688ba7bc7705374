using System;
using System.Collections;
using System.Windows;

namespace CynoDor.SharedUI.DragDrop
{
    /// <summary>
    /// A view model that decides about drops on its items controls (set as DragDrop.DropHandler).
    /// </summary>
    public interface IDropTarget
    {
        /// <summary>
        /// Sets Effects (and DropTargetAdorner) when the drop is accepted; Effects None refuses it.
        /// </summary>
        void DragOver(IDropInfo dropInfo);

        void Drop(IDropInfo dropInfo);
    }

    /// <summary>
    /// Where the drag started: the dragged item and the collection it came from.
    /// </summary>
    public interface IDragInfo
    {
        object Data { get; }

        IEnumerable SourceCollection { get; }

        UIElement VisualSource { get; }
    }

    /// <summary>
    /// The drag over a drop target: data, the item and collection under the mouse, where it would
    /// be inserted, and the effect the handler allows.
    /// </summary>
    public interface IDropInfo
    {
        object Data { get; }

        IDragInfo DragInfo { get; }

        object TargetItem { get; }

        IEnumerable TargetCollection { get; }

        int InsertIndex { get; }

        RelativeInsertPosition InsertPosition { get; }

        UIElement VisualTarget { get; }

        DragDropEffects Effects { get; set; }

        DropTargetAdorners DropTargetAdorner { get; set; }
    }

    [Flags]
    public enum RelativeInsertPosition
    {
        None = 0,
        BeforeTargetItem = 1,
        AfterTargetItem = 2,
        TargetItemCenter = 4
    }

    /// <summary>
    /// How the target shows an accepted drop.
    /// </summary>
    public enum DropTargetAdorners
    {
        None,
        Highlight,
        Insert
    }

    public class DragInfo : IDragInfo
    {
        public DragInfo(object data, IEnumerable sourceCollection, UIElement visualSource)
        {
            Data = data;
            SourceCollection = sourceCollection;
            VisualSource = visualSource;
        }

        public object Data { get; }

        public IEnumerable SourceCollection { get; }

        public UIElement VisualSource { get; }
    }

    public class DropInfo : IDropInfo
    {
        public DropInfo(IDragInfo dragInfo, object targetItem, IEnumerable targetCollection, int insertIndex, RelativeInsertPosition insertPosition, UIElement visualTarget)
        {
            DragInfo = dragInfo;
            TargetItem = targetItem;
            TargetCollection = targetCollection;
            InsertIndex = insertIndex;
            InsertPosition = insertPosition;
            VisualTarget = visualTarget;
        }

        public object Data => DragInfo?.Data;

        public IDragInfo DragInfo { get; }

        public object TargetItem { get; }

        public IEnumerable TargetCollection { get; }

        public int InsertIndex { get; }

        public RelativeInsertPosition InsertPosition { get; }

        public UIElement VisualTarget { get; }

        public DragDropEffects Effects { get; set; } = DragDropEffects.None;

        public DropTargetAdorners DropTargetAdorner { get; set; }
    }
}
