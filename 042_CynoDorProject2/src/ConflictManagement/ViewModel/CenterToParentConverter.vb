Imports System.Globalization

Namespace ConflictManagement.ViewModel
    ''' <summary>
    ''' Versatz, der ein Element in seinem Elternelement mittig setzt: (Größe des Elternelements - Größe des Elements) / 2.
    ''' </summary>
    Public Class CenterToParentConverter
        Implements IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            If values Is Nothing OrElse values.Length < 2 OrElse Not TypeOf values(0) Is Double OrElse Not TypeOf values(1) Is Double Then Return 0.0
            Return (CDbl(values(0)) - CDbl(values(1))) / 2
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
