using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace CynoDor.SharedUI.Layout
{
    public enum AutoGridLayoutMode
    {
        /// <summary>Each child gets a column of its own, side by side.</summary>
        ColumnsFixed,
        /// <summary>Each child gets a row of its own, one below the other.</summary>
        RowsFixed
    }

    /// <summary>
    /// Panel that places its children without row/column definitions: in columns of ColumnWidth
    /// (star = share of the width) or in rows of their own height, with the given spacing.
    /// </summary>
    public class AutoGrid : Panel
    {
        public AutoGridLayoutMode LayoutMode { get; set; }

        public double ColumnSpacing { get; set; }

        public double RowSpacing { get; set; }

        public GridLength ColumnWidth { get; set; } = new GridLength(1, GridUnitType.Star);

        /// <summary>
        /// Children are placed in the order they were added (the only placement this panel knows).
        /// </summary>
        public bool AutoPlacement { get; set; } = true;

        private double GetColumnWidth(double available, int count)
        {
            if (!ColumnWidth.IsStar || double.IsInfinity(available)) return ColumnWidth.IsAbsolute ? ColumnWidth.Value : double.PositiveInfinity;
            return Math.Max(0, (available - ColumnSpacing * (count - 1)) / count);
        }

        protected override Size MeasureOverride(Size availableSize)
        {
            var children = InternalChildren.Cast<UIElement>().ToList();
            if (children.Count == 0) return new Size();
            if (LayoutMode == AutoGridLayoutMode.ColumnsFixed)
            {
                var width = GetColumnWidth(availableSize.Width, children.Count);
                foreach (var child in children) child.Measure(new Size(width, availableSize.Height));
                return new Size(children.Sum(c => c.DesiredSize.Width) + ColumnSpacing * (children.Count - 1), children.Max(c => c.DesiredSize.Height));
            }
            foreach (var child in children) child.Measure(new Size(availableSize.Width, double.PositiveInfinity));
            return new Size(children.Max(c => c.DesiredSize.Width), children.Sum(c => c.DesiredSize.Height) + RowSpacing * (children.Count - 1));
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            var children = InternalChildren.Cast<UIElement>().ToList();
            double offset = 0;
            if (LayoutMode == AutoGridLayoutMode.ColumnsFixed)
            {
                var width = GetColumnWidth(finalSize.Width, children.Count);
                foreach (var child in children)
                {
                    var w = double.IsInfinity(width) ? child.DesiredSize.Width : width;
                    child.Arrange(new Rect(offset, 0, w, finalSize.Height));
                    offset += w + ColumnSpacing;
                }
            }
            else
            {
                foreach (var child in children)
                {
                    child.Arrange(new Rect(0, offset, finalSize.Width, child.DesiredSize.Height));
                    offset += child.DesiredSize.Height + RowSpacing;
                }
            }
            return finalSize;
        }
    }
}
