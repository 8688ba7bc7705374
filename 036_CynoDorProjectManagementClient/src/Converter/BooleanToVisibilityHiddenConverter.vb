' Maps a nullable Boolean to Visible or Hidden for one-way bindings, with any non-Nothing
' parameter inverting the input.
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
Partial Public Class BooleanToVisibilityHiddenConverter
    Implements IValueConverter


    Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        ' Nothing gives an empty nullable that skips inversion and ends as Hidden; a non-Boolean
        ' value throws InvalidCastException.
        Dim boolValue As System.Nullable(Of Boolean) = CType(value, System.Nullable(Of Boolean))
        If parameter IsNot Nothing AndAlso boolValue.HasValue Then
            boolValue = Not (boolValue.GetValueOrDefault)
        End If

        If (boolValue.HasValue AndAlso (boolValue.Value = True)) Then
            Return System.Windows.Visibility.Visible
        Else
            ' Hidden keeps the element's layout space, unlike Collapsed.
            Return System.Windows.Visibility.Hidden
        End If

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
