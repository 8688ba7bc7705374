' Maps a nullable Boolean to Visibility, inverted: False gives Visible, while True and null give
' Collapsed. Any non-null parameter flips the input first, which restores the normal mapping.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
  Public Class OppositeBooleanToVisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type,
                            parameter As Object,
                            culture As CultureInfo) As Object Implements IValueConverter.Convert
      ' DirectCast to Boolean? accepts a boxed Boolean or Nothing, and any other type throws
      ' InvalidCastException.
      Dim isVisible As Boolean? = DirectCast(value, Boolean?)

      If parameter IsNot Nothing AndAlso isVisible.HasValue Then
        isVisible = Not isVisible.Value
      End If

      ' Example: True with a parameter becomes False, so Visible; null stays Collapsed with or
      ' without a parameter.
      Return If(isVisible.HasValue AndAlso Not isVisible.Value, Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Throw New NotImplementedException()
    End Function
  End Class
End Namespace
