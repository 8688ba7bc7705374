/*
 * Renders a WPF element at 384 DPI onto a white background and puts the image on the clipboard or
 * writes it to a PNG file. ExportToBitmap and ExportToBitmapWithOutResize have the same steps, so
 * both file exporters produce the same image. Each render swaps the element's LayoutTransform for
 * an identity scale and lays the element out at its desired size from the origin. It then draws a
 * white rectangle and the element, restores the transform and lays the element out again.
 * Afterwards the element is arranged at its desired size from the origin.
 */
using System.IO;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Shapes;

namespace System.Runtime.CompilerServices
{

    [Runtime.InteropServices.ComVisible(false)]
    public static class FrameworkElementExtensions
    {
        public static void ExportBitmapToClipboard(FrameworkElement element)
        {
            System.Windows.Clipboard.SetImage(FrameworkElementExtensions.ExportToBitmap(element));
        }
        public static void ExportBitmapToFile(FrameworkElement element, string filename)
        {
            // FileMode.Create overwrites an existing file, and the stream opens before rendering,
            // so a failed render leaves an empty file.
            using (FileStream fileStream = new FileStream(filename, FileMode.Create))
            {
                PngBitmapEncoder pngBitmapEncoder = new PngBitmapEncoder();
                BitmapSource bitmapSource = FrameworkElementExtensions.ExportToBitmap(element);
                pngBitmapEncoder.Frames.Add(BitmapFrame.Create(bitmapSource));
                pngBitmapEncoder.Save(fileStream);
                fileStream.Close();
            }
        }
        public static void ExportBitmapToFileWithoutResize(FrameworkElement element, string filename)
        {
            using (FileStream fileStream = new FileStream(filename, FileMode.Create))
            {
                PngBitmapEncoder pngBitmapEncoder = new PngBitmapEncoder();

                // Takes the same steps as ExportToBitmap.
                BitmapSource bitmapSource = FrameworkElementExtensions.ExportToBitmapWithOutResize(element);

                pngBitmapEncoder.Frames.Add(BitmapFrame.Create(bitmapSource));
                pngBitmapEncoder.Save(fileStream);
                fileStream.Close();
            }
        }
        public static BitmapSource ExportToBitmap(FrameworkElement element)
        {
            if (element == null) return null;
            Transform layoutTransform = element.LayoutTransform;
            // An identity scale keeps any zoom held in the layout transform from changing the
            // measured size.
            element.LayoutTransform = new ScaleTransform(1.0, 1.0);
            // Infinite available space lets the element measure to the full size of its content.
            element.Measure(new System.Windows.Size(double.PositiveInfinity, double.PositiveInfinity));
            element.Arrange(new System.Windows.Rect(new System.Windows.Point(0.0, 0.0), element.DesiredSize));
            
            // ActualWidth and ActualHeight leave out margins, so these are added. A 200x100
            // element with a margin of 10 on each side gives 220x120.
            var _renderHeight = element.ActualHeight + element.Margin.Top + element.Margin.Bottom;
            var _renderWidth = element.ActualWidth + element.Margin.Left + element.Margin.Right;
            
            var _renderDpi = 384;
            // 384 / 96 gives a scale of 4, so 220x120 becomes an 880x480 pixel bitmap.
            var _scale = _renderDpi / 96.0;

            // In a checked context, a pixel size too large for an int throws OverflowException
            // instead of wrapping.
            RenderTargetBitmap renderTargetBitmap =
                checked(new RenderTargetBitmap((int)System.Math.Round((_renderWidth * _scale)),
                                               (int)System.Math.Round((_renderHeight * _scale)),
                                               _renderDpi,
                                               _renderDpi,
                                               PixelFormats.Default));

            // Erstellte whiteRect füllt den gesamten Hintergrund. 
            Rectangle whiteRect = new Rectangle { Width = _renderWidth, Height = _renderHeight, Fill = Brushes.White };
            // The white rectangle is drawn first, so areas the element leaves transparent come out
            // white in the bitmap.
            whiteRect.Measure(element.RenderSize);
            whiteRect.Arrange(new System.Windows.Rect(element.RenderSize));
            renderTargetBitmap.Render(whiteRect);

            


            // The element is drawn over the white background at the bitmap's 384 DPI.
            renderTargetBitmap.Render(element);
            // Restores the saved transform and lays the element out again so it shows as before.
            // The returned bitmap keeps what was already rendered.
            element.LayoutTransform = layoutTransform;
            element.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            element.Arrange(new System.Windows.Rect(new System.Windows.Point(0.0, 0.0), element.DesiredSize));
            return renderTargetBitmap;
        }
        /// <summary>
        /// Takes the same steps as ExportToBitmap, with the same scale and white background.
        /// </summary>
        public static BitmapSource ExportToBitmapWithOutResize(FrameworkElement element)
        {
            if (element == null) return null;
            Transform layoutTransform = element.LayoutTransform;
            element.LayoutTransform = new ScaleTransform(1.0, 1.0);
            element.Measure(new System.Windows.Size(double.PositiveInfinity, double.PositiveInfinity));
            element.Arrange(new System.Windows.Rect(new System.Windows.Point(0.0, 0.0), element.DesiredSize));


            var _renderHeight = element.ActualHeight + element.Margin.Top + element.Margin.Bottom;
            var _renderWidth = element.ActualWidth + element.Margin.Left + element.Margin.Right;
            
            var _renderDpi = 384;
            var _scale = _renderDpi / 96.0;

            RenderTargetBitmap renderTargetBitmap =
                checked(new RenderTargetBitmap((int)System.Math.Round((_renderWidth * _scale)),
                                               (int)System.Math.Round((_renderHeight * _scale)),
                                               _renderDpi,
                                               _renderDpi,
                                               PixelFormats.Default));

            // Erstellte whiteRect füllt den gesamten Hintergrund. 
            Rectangle whiteRect = new Rectangle { Width = _renderWidth, Height = _renderHeight, Fill = Brushes.White  };
            whiteRect.Measure(element.RenderSize);
            whiteRect.Arrange(new System.Windows.Rect(element.RenderSize));
            // The white rectangle is drawn first, so areas the element leaves transparent come out
            // white in the bitmap.
            renderTargetBitmap.Render(whiteRect);


            


            renderTargetBitmap.Render(element);
            // Restores the saved transform and lays the element out again, as ExportToBitmap does.
            element.LayoutTransform = layoutTransform;
            element.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            element.Arrange(new System.Windows.Rect(new System.Windows.Point(0.0, 0.0), element.DesiredSize));
            return renderTargetBitmap;
        }
    }
}
