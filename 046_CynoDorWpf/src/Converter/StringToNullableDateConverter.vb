' Parses text into a nullable DateTime and formats it back as a short date, giving null when the
' text cannot be read.
Namespace Converter
Public Class StringToNullableDateConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        If value Is Nothing Then
            Return Nothing
        End If

        Dim dateString As String = value.ToString()
        Dim parsedDate As System.DateTime

        ' TryParse uses the current culture, not the culture argument. It fills parsedDate only
        ' when it returns True.
        If System.DateTime.TryParse(dateString, parsedDate) Then
            Return parsedDate
        End If

        ' If we can't parse the date, just return null...
        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If value Is Nothing Then
            Return Nothing
        End If

        Dim nullableDateValue = CType(value, DateTime?)

        If nullableDateValue.HasValue Then
            ' ToShortDateString also follows the current culture and drops the time of day, so a
            ' time typed into the text is lost on the round trip.
            Return nullableDateValue.Value.ToShortDateString()
        Else
            Return Nothing
        End If
    End Function
End Class
End Namespace
