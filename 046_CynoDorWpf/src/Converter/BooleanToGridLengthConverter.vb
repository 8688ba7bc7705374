Imports System.Globalization
Imports System.Text
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
''' <summary>
''' Converts a boolean value to a value that one of a respective GridLength instance with GridUnitType Star or Auto.
''' </summary>
''' <seealso cref="System.Windows.Data.IValueConverter" />
Public Class BooleanToGridLengthConverter : Implements IValueConverter
    ''' <summary>
    ''' True gives 1* (takes the remaining space); False or Nothing gives Auto. A value that is not
    ''' Boolean throws on the cast.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim [boolean] = CType(value, Boolean?)

        ' Any parameter that is not Nothing inverts the value. Nothing stays Auto even with a
        ' parameter.
        If parameter IsNot Nothing AndAlso [boolean].HasValue Then
            [boolean] = Not [boolean].Value
        End If

        If [boolean].HasValue AndAlso [boolean].Value Then
            Return New GridLength(1, GridUnitType.Star)
        Else
            Return New GridLength(1, GridUnitType.Auto)
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
