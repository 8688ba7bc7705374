Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
  Public Class NullImageConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      ' Returning UnsetValue rather than Nothing makes the binding use its FallbackValue or the
      ' property default when no image is set.
      If value Is Nothing Then Return DependencyProperty.UnsetValue
      Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return Binding.DoNothing
    End Function
  End Class
End Namespace
