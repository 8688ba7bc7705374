' Returns True only when the bound Visibility is Visible, and False for Hidden, Collapsed or null.
' Any non-null parameter inverts the answer. Only the one-way conversion is supported.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter

  Public Class VisibilityToBooleanConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      Dim result As Boolean = False
      ' CType to Nullable(Of Visibility) lets a null value through as an empty nullable instead of
      ' failing.
      Dim vis = CType(value, Nullable(Of Visibility))

      If vis.HasValue AndAlso vis.Value = Visibility.Visible Then
        result = True
      End If

      If parameter IsNot Nothing Then result = Not result

      Return result
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Throw New NotImplementedException()
    End Function
  End Class
End Namespace
