Imports System.Windows
Imports System.Windows.Data

Namespace Converter
Partial Public Class EmptyListToVisibilityConverter
    Implements IValueConverter

    ''' <summary>
    ''' An empty collection gives Collapsed, and Nothing gives Visible. A value that is not an
    ''' ICollection makes the cast throw.
    ''' </summary>
    Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        If (value IsNot Nothing) Then

            Dim collection As System.Collections.ICollection = CType(value, System.Collections.ICollection)

            If (collection.Count = 0) Then
                Return Windows.Visibility.Collapsed
            Else
                Return Windows.Visibility.Visible
            End If
        Else
            Return Windows.Visibility.Visible
        End If

    End Function


End Class
End Namespace
