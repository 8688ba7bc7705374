/*
 * Wraps TextRenderer.MeasureText with flag sets that keep the Graphics clipping and translate
 * transform. The three-argument MeasureText proposes a zero size without word breaking. The width
 * overload proposes that width with a 999999 height and adds word breaking and left and right
 * padding, so the returned height covers all wrapped lines.
 */
using System.Windows.Forms;
using System.Drawing;

namespace CynoDor
{
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public class MeasureTextHelper
	{
		public MeasureTextHelper()
		{
		}

		public static TextFormatFlags GetTextRendererFlags()
		{
		    TextFormatFlags flags = TextFormatFlags.PreserveGraphicsClipping | TextFormatFlags.PreserveGraphicsTranslateTransform;
		    return flags;
		}
						
		public static SizeF MeasureText(Graphics g, string text, Font font)
		{
		    System.Drawing.SizeF szf = MeasureTextSimple(g, text, font, new SizeF(0, 0));
		    return szf;
		}

		public static SizeF MeasureText(Graphics g, string text, Font font, int width)
		{
		    System.Drawing.SizeF szf = MeasureText(g, text, font, new SizeF(width, 999999));
		    return szf;
		}
		
		public static SizeF MeasureText(Graphics g, string text, Font font, SizeF size)
		{
		    var flags =
		        TextFormatFlags.LeftAndRightPadding | TextFormatFlags.WordBreak | TextFormatFlags.NoFullWidthCharacterBreak
		        | TextFormatFlags.PreserveGraphicsClipping | TextFormatFlags.PreserveGraphicsTranslateTransform;

		    // Size.Ceiling rounds the proposed size up, e.g. 120.2 by 15.5 becomes 121 by 16.
		    SizeF result = TextRenderer.MeasureText(g, text, font, System.Drawing.Size.Ceiling(size), flags);
		    return result;
		}

		public static SizeF MeasureTextSimple(Graphics g, string text, Font font, SizeF size)
		{
		    SizeF result;
	        result = TextRenderer.MeasureText(g, text, font, Size.Ceiling(size), GetTextRendererFlags());
		    return result;
		}
	}
}
