' Maps a Boolean or nullable Boolean to Visible or Collapsed for one-way bindings; any non-null
' ConverterParameter inverts the mapping, and ConvertBack is not supported.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter

    Public Class BooleanToVisibilityConverter
        Implements IValueConverter

#Region "IValueConverter Members"
        ''' <summary>
        ''' Zum Source-Wert (1. Parameter) wird in das
        ''' Ziel ein Wert (Rückgabewert) übertragen.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim b As Boolean? = CType(value, Boolean?)

            ' Only whether a parameter is present matters, not its content, so
            ' ConverterParameter=False still inverts; a Nothing value is left alone and later
            ' yields Collapsed. For example, True with a parameter becomes False and returns
            ' Collapsed.
            If Not IsNothing(parameter) AndAlso b.HasValue Then
                b = Not b.Value
            End If

            If b.HasValue AndAlso b.Value Then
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
