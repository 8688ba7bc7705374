Imports System.Windows
Imports System.Windows.Data

Namespace Converter
Partial Public Class BooleanToVisibilityHiddenConverter
    Implements IValueConverter


    ''' <summary>
    ''' True gives Visible, while False or Nothing gives Hidden, which keeps the layout space. Any
    ''' non-null parameter inverts a value, but Nothing stays Hidden.
    ''' </summary>
    Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        Dim boolValue As System.Nullable(Of Boolean) = CType(value, System.Nullable(Of Boolean))
        If parameter IsNot Nothing AndAlso boolValue.HasValue Then
            boolValue = Not (boolValue.GetValueOrDefault)
        End If

        If (boolValue.HasValue AndAlso (boolValue.Value = True)) Then
            Return Windows.Visibility.Visible
        Else
            Return Windows.Visibility.Hidden
        End If

    End Function

End Class
End Namespace
