' Reports whether a bound Visibility is Visible as a Boolean for one-way bindings, and any
' non-null ConverterParameter flips the result.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter

    Public Class VisibilityToBooleanConverter
        Implements IValueConverter

#Region "IValueConverter Members"
        ''' <summary>
        ''' Zum Source-Wert (1. Parameter) wird in das
        ''' Ziel ein Wert (Rückgabewert) übertragen.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim b As Boolean = False
            ' Hidden, Collapsed and Nothing all give False before the optional flip; for example,
            ' Collapsed with a parameter supplied returns True.
            Dim v As Nullable(Of Visibility) = CType(value, Nullable(Of Visibility))
            If v.HasValue AndAlso v.Value = Visibility.Visible Then
                b = True
            End If

            ' The parameter's value is ignored; only whether one is given counts, so even a
            ' parameter of False flips the result.
            If Not IsNothing(parameter) Then
                b = Not b
            End If

            Return b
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
