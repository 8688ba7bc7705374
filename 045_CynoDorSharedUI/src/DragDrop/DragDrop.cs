using System.Collections;
using System.Windows;
using System.Linq;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace CynoDor.SharedUI.DragDrop
{
    /// <summary>
    /// Attached properties that make an items control a drag source and/or a drop target; the
    /// DropHandler (a view model) decides about each drop, else the DefaultDropHandler.
    /// </summary>
    public static class DragDrop
    {
        private const string DataFormat = "CynoDor.SharedUI.DragDrop.DragInfo";
        private static Point _dragStart;
        private static DragInfo _dragInfo;

        public static IDropTarget DefaultDropHandler { get; } = new DefaultDropHandler();

        public static readonly DependencyProperty IsDragSourceProperty = DependencyProperty.RegisterAttached(
            "IsDragSource", typeof(bool), typeof(DragDrop), new UIPropertyMetadata(false, IsDragSourceChanged));

        public static readonly DependencyProperty IsDropTargetProperty = DependencyProperty.RegisterAttached(
            "IsDropTarget", typeof(bool), typeof(DragDrop), new UIPropertyMetadata(false, IsDropTargetChanged));

        public static readonly DependencyProperty DropHandlerProperty = DependencyProperty.RegisterAttached(
            "DropHandler", typeof(IDropTarget), typeof(DragDrop));

        public static bool GetIsDragSource(UIElement target) => (bool)target.GetValue(IsDragSourceProperty);
        public static void SetIsDragSource(UIElement target, bool value) => target.SetValue(IsDragSourceProperty, value);
        public static bool GetIsDropTarget(UIElement target) => (bool)target.GetValue(IsDropTargetProperty);
        public static void SetIsDropTarget(UIElement target, bool value) => target.SetValue(IsDropTargetProperty, value);
        public static IDropTarget GetDropHandler(UIElement target) => (IDropTarget)target.GetValue(DropHandlerProperty);
        public static void SetDropHandler(UIElement target, IDropTarget value) => target.SetValue(DropHandlerProperty, value);

        private static void IsDragSourceChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (!(d is UIElement element)) return;
            element.PreviewMouseLeftButtonDown -= DragSourceMouseDown;
            element.PreviewMouseMove -= DragSourceMouseMove;
            if ((bool)e.NewValue)
            {
                element.PreviewMouseLeftButtonDown += DragSourceMouseDown;
                element.PreviewMouseMove += DragSourceMouseMove;
            }
        }

        private static void IsDropTargetChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (!(d is UIElement element)) return;
            element.AllowDrop = (bool)e.NewValue;
            element.DragOver -= DropTargetDragOver;
            element.Drop -= DropTargetDrop;
            if ((bool)e.NewValue)
            {
                element.DragOver += DropTargetDragOver;
                element.Drop += DropTargetDrop;
            }
        }

        private static void DragSourceMouseDown(object sender, MouseButtonEventArgs e)
        {
            var source = (UIElement)sender;
            _dragStart = e.GetPosition(source);
            var container = FindContainer(e.OriginalSource as DependencyObject, out var owner);
            _dragInfo = container == null ? null : new DragInfo(owner.ItemContainerGenerator.ItemFromContainer(container), owner.ItemsSource ?? owner.Items, source);
        }

        private static void DragSourceMouseMove(object sender, MouseEventArgs e)
        {
            if (_dragInfo == null || e.LeftButton != MouseButtonState.Pressed) return;
            var position = e.GetPosition((IInputElement)sender);
            if (System.Math.Abs(position.X - _dragStart.X) < SystemParameters.MinimumHorizontalDragDistance &&
                System.Math.Abs(position.Y - _dragStart.Y) < SystemParameters.MinimumVerticalDragDistance) return;
            var dragInfo = _dragInfo;
            _dragInfo = null;
            System.Windows.DragDrop.DoDragDrop((DependencyObject)sender, new DataObject(DataFormat, dragInfo), DragDropEffects.Move | DragDropEffects.Copy);
        }

        private static DropInfo CreateDropInfo(object sender, DragEventArgs e)
        {
            var target = (UIElement)sender;
            var dragInfo = e.Data.GetData(DataFormat) as IDragInfo;
            var container = FindContainer(e.OriginalSource as DependencyObject, out var owner);
            if (container == null)
            {
                var itemsControl = target as ItemsControl;
                var items = itemsControl?.ItemsSource ?? itemsControl?.Items;
                return new DropInfo(dragInfo, null, items, items?.Cast<object>().Count() ?? 0, RelativeInsertPosition.None, target);
            }
            var index = owner.ItemContainerGenerator.IndexFromContainer(container);
            var y = e.GetPosition(container).Y;
            var before = y < container.RenderSize.Height / 2;
            var position = before ? RelativeInsertPosition.BeforeTargetItem : RelativeInsertPosition.AfterTargetItem;
            if (y > container.RenderSize.Height / 4 && y < container.RenderSize.Height * 3 / 4) position |= RelativeInsertPosition.TargetItemCenter;
            return new DropInfo(dragInfo, owner.ItemContainerGenerator.ItemFromContainer(container), owner.ItemsSource ?? owner.Items,
                before ? index : index + 1, position, target);
        }

        private static void DropTargetDragOver(object sender, DragEventArgs e)
        {
            var dropInfo = CreateDropInfo(sender, e);
            if (dropInfo.DragInfo != null)
                (GetDropHandler((UIElement)sender) ?? DefaultDropHandler).DragOver(dropInfo);
            e.Effects = dropInfo.Effects;
            e.Handled = true;
        }

        private static void DropTargetDrop(object sender, DragEventArgs e)
        {
            var dropInfo = CreateDropInfo(sender, e);
            if (dropInfo.DragInfo != null)
                (GetDropHandler((UIElement)sender) ?? DefaultDropHandler).Drop(dropInfo);
            e.Handled = true;
        }

        /// <summary>
        /// The item container (e.g. TreeViewItem) the element lies in, and the items control that made it.
        /// </summary>
        private static FrameworkElement FindContainer(DependencyObject element, out ItemsControl owner)
        {
            owner = null;
            while (element != null && !(element is ItemsControl))
            {
                element = element is Visual ? VisualTreeHelper.GetParent(element) : LogicalTreeHelper.GetParent(element);
            }
            while (element != null)
            {
                owner = ItemsControl.ItemsControlFromItemContainer(element);
                if (owner != null) return (FrameworkElement)element;
                element = VisualTreeHelper.GetParent(element);
            }
            return null;
        }
    }
}
