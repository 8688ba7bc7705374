Imports System.Windows
Imports System.Windows.Data

Namespace Converter
Partial Public Class ColumnWidthConverter
    Implements IValueConverter


    ''' <summary>
    ''' The parameter must be a numeric string, parsed with the current culture. For example, "120"
    ''' gives 120.0 when value is True and 0.0 otherwise. The parameter is parsed even when value is
    ''' False.
    ''' </summary>
    Function Convert(ByVal value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert


        Dim MyVisible As Boolean = value
        Dim col As Double = Double.Parse(TryCast(parameter, String))

        If MyVisible = True Then
            Return col ' Set your width the same way you did using the parameter
        Else
            Return 0.0  ' Set the column width to 0 to avoid width

        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

End Namespace
