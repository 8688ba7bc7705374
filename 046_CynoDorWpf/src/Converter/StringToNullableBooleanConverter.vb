' Maps loose yes/no text to a nullable Boolean and back to text. Anything it does not recognise
' becomes null.
Namespace Converter
Public Class StringToNullableBooleanConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        End If

        ' The text is lower-cased with the current culture before matching. So "YES", "Ja" and
        ' "-1" all give True, while "" or "maybe" fall through to Nothing.
        Select Case value.ToString().ToLower()
            Case "true", "t", "yes", "y", "ja", "j", "1", "-1"
                Return True
            Case "false", "f", "no", "n", "nein", "0"
                Return False
            Case Else
                ' If we can't parse the boolean, just return null...
                Return Nothing
        End Select
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If value Is Nothing Then
            Return Nothing
        End If

        Dim boolValue = CType(value, Boolean?)

        If boolValue.HasValue Then
            ' Produces "True" or "False", and Convert reads both back after lower-casing, so the
            ' value survives the round trip.
            Return boolValue.Value.ToString()
        Else
            Return Nothing
        End If
    End Function
End Class
End Namespace
