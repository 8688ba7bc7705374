/*
 * Measures strings for WinForms drawing through TextRenderer, either as unwrapped lines or wrapped
 * to a width. Every variant keeps the Graphics clipping and translate transform, so the size
 * matches what that same Graphics would draw.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CynoDor.Shared.Tools
{
    public class MeasureTextHelper
    {
        public static TextFormatFlags GetTextRendererFlags()
        {
            return TextFormatFlags.PreserveGraphicsClipping | TextFormatFlags.PreserveGraphicsTranslateTransform;
        }


        public static SizeF MeasureText(System.Drawing.Graphics g, string text, Font font)
        {
            var ret = MeasureTextSimple(g, text, font, new SizeF(0, 0));
            return ret;
        }


        public static SizeF MeasureText(Graphics g, string text, Font font, int width)
        {
            // The height of 999999 leaves the vertical extent effectively unbounded, so only the
            // width limits wrapping; for example, width 200 proposes 200 by 999999.
            return MeasureText(g, text, font, new SizeF(Convert.ToSingle(width), 999999));
        }


        public static SizeF MeasureText(Graphics g, string text, Font font, SizeF size)
        {
            // WordBreak wraps at the proposed width, and LeftAndRightPadding adds the side padding
            // TextRenderer uses when drawing, so results come out wider than the bare glyphs.
            var flags = GetTextRendererFlags() | TextFormatFlags.LeftAndRightPadding | TextFormatFlags.WordBreak |
                        TextFormatFlags.NoFullWidthCharacterBreak;
            // Size.Ceiling rounds each dimension up, so 120.2 becomes 121, because TextRenderer
            // only takes integer sizes.
            SizeF ret = TextRenderer.MeasureText(g, text, font, Size.Ceiling(size), flags);


            return ret;
        }


        public static SizeF MeasureTextSimple(Graphics g, string text, Font font, SizeF size)
        {
            // Without WordBreak the text is never wrapped, so the proposed size does not narrow
            // the result.
            var ret = TextRenderer.MeasureText(g, text, font, Size.Ceiling(size), GetTextRendererFlags());


            return ret;
        }
    }
}
