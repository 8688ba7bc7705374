' Maps a nullable Boolean to a row or column size for one-way bindings: star when true, Auto
' otherwise.
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
''' <summary>
''' Converter from boolean to gridlenth
''' </summary>
Partial Public Class BooleanToGridLengthConverter
    Implements IValueConverter


    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        ' A non-Boolean value throws InvalidCastException. Nothing gives an empty nullable, which
        ' is never inverted and always ends as Auto.
        Dim boolValue As System.Nullable(Of Boolean) = CType(value, System.Nullable(Of Boolean))
        ' Any non-Nothing parameter inverts, whatever its content: value True with parameter "x"
        ' becomes False and yields Auto.
        If parameter IsNot Nothing AndAlso boolValue.HasValue Then
            boolValue = Not (boolValue.GetValueOrDefault)
        End If

        If (boolValue.HasValue AndAlso (boolValue.Value = True)) Then
            ' 1* takes a share of the remaining space, while Auto sizes to the content.
            Return New GridLength(1, GridUnitType.Star)
        Else
            Return New GridLength(1, GridUnitType.Auto)
        End If

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
