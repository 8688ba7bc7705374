' Turns a Boolean into a column width. The converter parameter supplies the width, and False
' shrinks the column to zero.
Namespace Converter
Public Class ColumnWidthConverter
    Implements System.Windows.Data.IValueConverter

    ''' <summary>
    ''' The parameter is parsed with the current culture even when it is not used. Parameter "120"
    ''' gives 120.0 for True and 0.0 for False.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim include As Boolean = CBool(value)
        Dim width As Double = Double.Parse(TryCast(parameter, String))
        Return If(include, width, 0.0)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
