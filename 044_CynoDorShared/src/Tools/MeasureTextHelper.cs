/*
 * Measures text for Windows Forms drawing with TextRenderer while keeping the Graphics object's
 * clipping and translation in effect. The simple variant measures on one line with no size limit,
 * while the sized variants wrap words within the given width.
 */
using System.Drawing;
using System.Windows.Forms;

namespace CynoDor.Shared.Tools
{
    public class MeasureTextHelper
    {
        public static TextFormatFlags GetTextRendererFlags()
        {
            return TextFormatFlags.PreserveGraphicsClipping
                   | TextFormatFlags.PreserveGraphicsTranslateTransform;
        }

        public static SizeF MeasureText(Graphics g, string text, Font font)
        {
            return MeasureTextSimple(g, text, font, new SizeF(0, 0));
        }

        public static SizeF MeasureText(Graphics g, string text, Font font, int width)
        {
            // A height of 999999 leaves the vertical extent practically unbounded, so only the
            // width limits wrapping.
            return MeasureText(g, text, font, new SizeF(width, 999999));
        }

        public static SizeF MeasureText(Graphics g, string text, Font font, SizeF size)
        {
            const TextFormatFlags flags = TextFormatFlags.LeftAndRightPadding | TextFormatFlags.WordBreak
                                          | TextFormatFlags.NoFullWidthCharacterBreak
                                          | TextFormatFlags.PreserveGraphicsClipping
                                          | TextFormatFlags.PreserveGraphicsTranslateTransform;
            // Size.Ceiling rounds fractional proposed sizes up to whole pixels.
            return TextRenderer.MeasureText(g, text, font, Size.Ceiling(size), flags);
        }

        public static SizeF MeasureTextSimple(Graphics g, string text, Font font, SizeF size)
        {
            return TextRenderer.MeasureText(g, text, font, Size.Ceiling(size), GetTextRendererFlags());
        }
    }
}
