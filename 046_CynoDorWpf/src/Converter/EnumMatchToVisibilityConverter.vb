' Shows an element only when the text of a bound value, such as an enum member, matches the
' converter parameter.
Imports System.Windows

Namespace Converter
''' <summary>
''' Converts from an enum state to visibility
''' </summary>
Public Class EnumMatchToVisibilityConverter
    Implements System.Windows.Data.IValueConverter

#Region "IValueConverter Members"
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        ' A missing value or parameter counts as no match.
        If value Is Nothing OrElse parameter Is Nothing Then
            Return Visibility.Hidden
        End If

        Dim checkValue As String = value.ToString()
        Dim targetValue As String = parameter.ToString()

        ' Both sides are compared as strings, ignoring case under the current culture. A value
        ' whose ToString is "Ready" with parameter "ready" gives Visible; anything else gives
        ' Hidden, which still keeps the element's layout space.
        Return If(checkValue.Equals(targetValue, StringComparison.CurrentCultureIgnoreCase), Visibility.Visible, Visibility.Hidden)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
#End Region
End Class
End Namespace
