Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
''' <summary>
''' Converts a boolean to Visibility.Visible or Visibility.Hidden. The Converter supports inverting the boolean value by passing "Inverted" as the converter parameter.
''' </summary>
''' <seealso cref="System.Windows.Data.IValueConverter" />
Public Class BooleanToVisibilityHiddenConverter : Implements IValueConverter
    ''' <summary>
    ''' True gives Visible; False or Nothing gives Hidden, which keeps the element's layout space,
    ''' unlike Collapsed.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim [boolean] = CType(value, Boolean?)

        ' Any parameter that is not Nothing inverts the value, not only "Inverted". Nothing stays
        ' Hidden either way.
        If parameter IsNot Nothing AndAlso [boolean].HasValue Then
            [boolean] = Not [boolean].Value
        End If

        If [boolean].HasValue AndAlso [boolean].Value Then
            Return Visibility.Visible
        Else
            Return Visibility.Hidden
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
