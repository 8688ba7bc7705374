Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter

    Public Class EmptyStringToVisibilityConverter
        Implements IValueConverter

#Region "IValueConverter Members"
        ''' <summary>
        ''' Zum Source-Wert (1. Parameter) wird in das
        ''' Ziel ein Wert (Rückgabewert) übertragen.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' TryCast turns any non-string value into Nothing before the check, so such values are
            ' judged like a missing string and not by their text.
            If TryCast(value, String).IsNotEmpty Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Function

        ''' <summary>
        ''' Der Rückgabewert (1. Parameter) wird
        ''' in die Source übertragen.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function
#End Region
    End Class
End Namespace
