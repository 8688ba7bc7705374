' Hides an element while a bound collection is empty and shows it otherwise, for one-way bindings
' only.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Collections

Namespace Converter

    Public Class EmptyListToVisibilityConverter
        Implements IValueConverter

#Region "IValueConverter Members"
        ''' <summary>
        ''' Zum Source-Wert (1. Parameter) wird in das
        ''' Ziel ein Wert (Rückgabewert) übertragen.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' A Nothing source counts as non-empty and returns Visible, so the element stays shown
            ' before any collection is assigned; a non-null value must implement ICollection for
            ' the cast to succeed. For example, a list with zero items returns Collapsed and one
            ' with three returns Visible.
            If value IsNot Nothing Then
                If CType(value, ICollection).Count = 0 Then
                    Return Visibility.Collapsed
                Else
                    Return Visibility.Visible
                End If
            Else
                Return Visibility.Visible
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
