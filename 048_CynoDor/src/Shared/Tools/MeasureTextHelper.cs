using System;
using System.Drawing;
using System.Windows.Forms;

namespace CynoDor.Shared.Tools
{
  /// <summary>
  /// Text measurement through TextRenderer (GDI) with a shared base set of flags.
  /// </summary>
  public class MeasureTextHelper
  {
    /// <summary>
    /// Liefert die Flags, welche entsprechend die Textgröße beeinflussen
    /// </summary>
    /// <returns></returns>
    public static TextFormatFlags GetTextRendererFlags()
    {
      // These flags make TextRenderer honour the Graphics clipping and translation. All
      // measurements build on them.
      return TextFormatFlags.PreserveGraphicsClipping | TextFormatFlags.PreserveGraphicsTranslateTransform;
    }

    /// <summary>
    /// Misst die Textgröße
    /// <see cref="http://msdn.microsoft.com/library/system.windows.forms.textrenderer?redirectedfrom=MSDN">.NET Klasse TextRenderer.MeasureText</see>
    /// </summary>
    /// <param name="g"></param>
    /// <param name="text"></param>
    /// <param name="font"></param>
    /// <returns></returns>
    public static SizeF MeasureText(Graphics g, string text, Font font)
    {
      // Without WordBreak the text is not wrapped, so each explicit line is measured on one line.
      return MeasureTextHelper.MeasureTextSimple(g, text, font, new SizeF(0.0f, 0.0f));
    }

    /// <summary>
    /// Misst die Textgröße mit einer Vorgabe der Breite
    /// <see cref="http://msdn.microsoft.com/library/system.windows.forms.textrenderer?redirectedfrom=MSDN">.NET Klasse TextRenderer.MeasureText</see>
    /// </summary>
    /// <param name="g"></param>
    /// <param name="text"></param>
    /// <param name="font"></param>
    /// <param name="width"></param>
    /// <returns></returns>
    public static SizeF MeasureText(Graphics g, string text, Font font, int width)
    {
      // Only the width limits wrapping, since a height of 999999 is effectively unbounded.
      // Example: width 200 wraps at 200 px and the height grows with the text.
      return MeasureTextHelper.MeasureText(g, text, font, new SizeF(Convert.ToSingle(width), 999999f));
    }

    /// <summary>
    /// Misst die Textgröße mit einer Vorgabe der Breite
    /// <see cref="http://msdn.microsoft.com/library/system.windows.forms.textrenderer?redirectedfrom=MSDN">.NET Klasse TextRenderer.MeasureText</see>
    /// </summary>
    /// <param name="g"></param>
    /// <param name="text"></param>
    /// <param name="font"></param>
    /// <param name="size"></param>
    /// <returns></returns>
    public static SizeF MeasureText(Graphics g, string text, Font font, SizeF size)
    {
      // Adds padding on both sides and wraps at the proposed width. NoFullWidthCharacterBreak
      // keeps runs of full-width characters from being split at a line break.
      TextFormatFlags textRendererFlags = MeasureTextHelper.GetTextRendererFlags() | TextFormatFlags.LeftAndRightPadding | TextFormatFlags.WordBreak | TextFormatFlags.NoFullWidthCharacterBreak;
      // Size.Ceiling rounds the proposed size up to whole pixels, for example 120.2 x 15.5 becomes
      // 121 x 16. The result is always whole pixels.
      return (SizeF) TextRenderer.MeasureText((IDeviceContext) g, text, font, Size.Ceiling(size), textRendererFlags);
    }

    /// <summary>
    /// Misst die Textgröße mit einer Vorgabe. Im Gegensatz zur Textgröße
    /// wird hier nicht die Breite gemessen, wenn der Text noch in eine Zeile pasent
    /// PS: Je nach gewählter Höhe wird der gesplittete Text überlagert.
    /// <see cref="http://msdn.microsoft.com/library/system.windows.forms.textrenderer?redirectedfrom=MSDN">.NET Klasse TextRenderer.MeasureText</see>
    /// </summary>
    /// <param name="g"></param>
    /// <param name="text"></param>
    /// <param name="font"></param>
    /// <param name="size"></param>
    /// <returns></returns>
    public static SizeF MeasureTextSimple(Graphics g, string text, Font font, SizeF size)
    {
      // Uses only the base flags, so there is no padding and no wrapping, unlike MeasureText with
      // a size.
      return (SizeF) TextRenderer.MeasureText((IDeviceContext) g, text, font, Size.Ceiling(size), MeasureTextHelper.GetTextRendererFlags());
    }
  }
}
