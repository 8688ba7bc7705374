using System.Drawing;
using System.Windows.Forms;

namespace CynoDor.Shared.Tools
{
    /// <summary>
    /// Measures text with GDI TextRenderer, so the sizes match text drawn with TextRenderer.
    /// </summary>
    public class MeasureTextHelper
    {
        /// <summary>
        /// These flags are shared by both measuring paths.
        /// </summary>
        public static TextFormatFlags GetTextRendererFlags()
        {
            // The preserve flags make measurement honour the Graphics' clipping and translation,
            // as drawing on the same Graphics does.
            return TextFormatFlags.PreserveGraphicsClipping | TextFormatFlags.PreserveGraphicsTranslateTransform;
        }

        /// <summary>
        /// Ermittelt die Größe der des gezeichneten Textes.
        /// </summary>
        /// <param name="g">Grafik auf dem gezeichnet werden soll.</param>
        /// <param name="text">Der zu zeichnende Text.</param>
        /// <param name="font">Der gesetzte Font für die Zeichnung.</param>
        /// <returns>Gezeichnete Größe des Textes.</returns>
        public static SizeF MeasureText(Graphics g, string text, Font font)
        {
            // Ermittelt die Größe der des gezeichneten Textes.
            return MeasureTextSimple(g, text, font, new SizeF(0, 0));
        }

        /// <summary>
        /// Ermittelt die Größe der des gezeichneten Textes.
        /// </summary>
        /// <param name="g">Grafik auf dem gezeichnet werden soll.</param>
        /// <param name="text">Der zu zeichnende Text.</param>
        /// <param name="font">Der gesetzte Font für die Zeichnung.</param>
        /// <param name="width">Die max. Breite, die bei einem automatischen Umbruch nicht über schritten werden soll.</param>
        /// <returns>Gezeichnete Größe des Textes.</returns>
        public static SizeF MeasureText(Graphics g, string text, Font font, int width)
        {
            // Width 200 gives SizeF(200, 999999): the height is effectively unlimited, so only the
            // width wraps. This overload adds WordBreak and padding, while MeasureText without a
            // size passes 0 and does not wrap. Size.Ceiling rounds 150.2 up to 151.
            return MeasureText(g, text, font, new SizeF(System.Convert.ToSingle(width), 999999f));
        }

        /// <summary>
        /// Ermittelt die Größe der des gezeichneten Textes.
        /// </summary>
        /// <param name="g">Grafik auf dem gezeichnet werden soll.</param>
        /// <param name="text">Der zu zeichnende Text.</param>
        /// <param name="font">Der gesetzte Font für die Zeichnung.</param>
        /// <param name="size">Die max. Größe, die bei einem automatischen Umbruch nicht über schritten werden soll. Ist die Breite auf '0' gesetzt, wird kein Umbruch durchgeführt.</param>
        /// <returns>Gezeichnete Größe des Textes.</returns>
        public static SizeF MeasureText(Graphics g, string text, Font font, SizeF size)
        {
            // Calculate required transfer format flags
            // ReSharper disable once BitwiseOperatorOnEnumWihtoutFlags
            TextFormatFlags my_tff = GetTextRendererFlags() | TextFormatFlags.LeftAndRightPadding | TextFormatFlags.WordBreak | TextFormatFlags.NoFullWidthCharacterBreak;

            // Ermittelt die Größe der des gezeichneten Textes.
            return TextRenderer.MeasureText(g, text, font, Size.Ceiling(size), my_tff);
        }

        /// <summary>
        /// Ermittelt die Größe der des gezeichneten Textes.
        /// </summary>
        /// <param name="g">Grafik auf dem gezeichnet werden soll.</param>
        /// <param name="text">Der zu zeichnende Text.</param>
        /// <param name="font">Der gesetzte Font für die Zeichnung.</param>
        /// <param name="size">Die max. Größe, die bei einem automatischen Umbruch nicht über schritten werden soll. Ist die Breite auf '0' gesetzt, wird kein Umbruch durchgeführt.</param>
        /// <returns>Gezeichnete Größe des Textes.</returns>
        public static SizeF MeasureTextSimple(Graphics g, string text, Font font, SizeF size)
        {
            // Ermittelt die Größe der des gezeichneten Textes.
            return TextRenderer.MeasureText(g, text, font, Size.Ceiling(size), GetTextRendererFlags());
        }
    }
}
