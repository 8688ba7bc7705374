' Passes a bound value through unchanged, except that null is turned into
' DependencyProperty.UnsetValue.
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
Public Class NullImageConverter
    Implements System.Windows.Data.IValueConverter

#Region "IValueConverter Members"
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            ' UnsetValue makes the binding use its FallbackValue, or else the property's default,
            ' instead of assigning null.
            Return DependencyProperty.UnsetValue
        Else
            Return value
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' DoNothing leaves the source untouched, so the binding never writes back.
        Return Binding.DoNothing
    End Function
#End Region
End Class
End Namespace
