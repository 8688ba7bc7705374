Imports System.Windows

Namespace Converter
''' <summary>
''' Converts a boolean to Visibility.Visible or Visbility.Collapsed. The Converter supports inverting the boolean value by passing "Inverted" as the converter parameter.
''' </summary>
''' <seealso cref="System.Windows.Data.IValueConverter" />
Public Class OppositeBooleanToVisibilityConverter
    Implements System.Windows.Data.IValueConverter

#Region "IValueConverter Members"
    ''' <summary>
    ''' This is the reverse of the usual converter: False gives Visible, while True or Nothing gives
    ''' Collapsed.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim boolValue = CType(value, Boolean?)

        ' Any parameter that is not Nothing flips the value first, so True then gives Visible.
        ' Nothing stays Collapsed.
        If parameter IsNot Nothing AndAlso boolValue.HasValue Then
            boolValue = Not boolValue.Value
        End If

        Return If(boolValue.HasValue AndAlso (Not boolValue.Value), Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
#End Region
End Class
End Namespace
