' Hides an element bound to an empty collection and shows it for a collection with items or for
' Nothing.
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
Partial Public Class EmptyListToVisibilityConverter
    Implements IValueConverter

    Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        If (value IsNot Nothing) Then

            ' A value that is not an ICollection throws InvalidCastException; a plain IEnumerable
            ' is not enough.
            Dim collection As System.Collections.ICollection = CType(value, System.Collections.ICollection)

            If (collection.Count = 0) Then
                Return System.Windows.Visibility.Collapsed
            Else
                Return System.Windows.Visibility.Visible
            End If
        Else
            ' Nothing counts as visible, so an element stays shown before its collection is
            ' assigned.
            Return System.Windows.Visibility.Visible
        End If

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
