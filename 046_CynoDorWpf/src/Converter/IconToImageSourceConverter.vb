' Lets XAML bind an image to a System.Drawing.Icon by building a WPF BitmapSource from the icon's
' native handle.
Namespace Converter
Public Class IconToImageSourceConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim sourceIcon As System.Drawing.Icon = TryCast(value, System.Drawing.Icon)
        ' Any other value, including null, is written out as a trace warning and yields Nothing,
        ' leaving the target without a source instead of throwing.
        If sourceIcon Is Nothing Then
            Trace.TraceWarning("Attempted to convert {0} instead of Icon object in IconToImageSourceConverter", value)
            Return Nothing
        End If
        ' Int32Rect.Empty takes the whole icon, and FromEmptyOptions keeps its native size.
        Return System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(sourceIcon.Handle, System.Windows.Int32Rect.Empty, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
