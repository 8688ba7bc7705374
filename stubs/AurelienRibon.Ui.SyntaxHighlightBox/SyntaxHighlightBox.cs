// Stand-in for AurelienRibon.Ui.SyntaxHighlightBox: a text box that paints its text through the
// current highlighter (IHighlighter colours a FormattedText), and the registry of named highlighters.
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace AurelienRibon.Ui.SyntaxHighlightBox
{
    public interface IHighlighter
    {
        /// <summary>
        /// Colours parts of the text; returns the state a following block starts in.
        /// </summary>
        int Highlight(FormattedText text, int previousBlockCode);
    }

    public class HighlighterManager
    {
        public static HighlighterManager Instance { get; } = new HighlighterManager();

        public IDictionary<string, IHighlighter> Highlighters { get; } = new Dictionary<string, IHighlighter>();
    }

    public class SyntaxHighlightBox : TextBox
    {
        public SyntaxHighlightBox()
        {
            AcceptsReturn = true;
            AcceptsTab = true;
            // The text box paints only caret and selection; OnRender paints the coloured text.
            Foreground = Brushes.Transparent;
            TextChanged += (s, e) => InvalidateVisual();
        }

        public IHighlighter CurrentHighlighter { get; set; }

        protected override void OnRender(DrawingContext drawingContext)
        {
            base.OnRender(drawingContext);
            var text = new FormattedText(Text ?? string.Empty, CultureInfo.CurrentCulture, FlowDirection,
                new Typeface(FontFamily, FontStyle, FontWeight, FontStretch), FontSize, Brushes.Black,
                VisualTreeHelper.GetDpi(this).PixelsPerDip);
            CurrentHighlighter?.Highlight(text, -1);
            drawingContext.DrawText(text, new Point(Padding.Left + BorderThickness.Left + 2, Padding.Top + BorderThickness.Top - VerticalOffset));
        }
    }
}
