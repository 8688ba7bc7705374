Namespace Converter
''' <summary>
''' Turns a bound value into a Boolean for one-way WPF bindings. ConvertBack throws, so a binding
''' that writes back to its source must not use this converter.
''' </summary>
Public Class EmptyStringToBooleanConverter
    Implements System.Windows.Data.IValueConverter

    ''' <summary>
    ''' The result is whatever IsNotEmpty returns. targetType, parameter and culture are ignored.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' TryCast turns values that are not strings into Nothing before IsNotEmpty is checked.
        Return TryCast(value, String).IsNotEmpty()
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
