Imports System.Windows.Data

Namespace Converter
Public Class EnumMatchToBooleanConverter
    Implements IValueConverter


    ''' <summary>
    ''' Compares text forms ignoring case, so a value whose text is "Open" with parameter "open"
    ''' gives True. Nothing on either side gives False.
    ''' </summary>
    Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        If value Is Nothing OrElse parameter Is Nothing Then
            Return False
        End If

        Dim checkValue As String = value.ToString()
        Dim targetValue As String = parameter.ToString()
        Return checkValue.Equals(targetValue, StringComparison.CurrentCultureIgnoreCase)

    End Function

    ''' <summary>
    ''' Only True maps back, parsing the parameter as a member of targetType. Enum.Parse throws if
    ''' no member matches. False returns Binding.DoNothing and leaves the source alone.
    ''' </summary>
    Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack

        If value Is Nothing OrElse parameter Is Nothing Then
            Return Nothing
        End If

        Dim useValue As Boolean = DirectCast(value, Boolean)
        Dim targetValue As String = parameter.ToString()
        If useValue = True Then
            Return [Enum].Parse(targetType, targetValue)
        End If

        Return Binding.DoNothing

    End Function

End Class
End Namespace
