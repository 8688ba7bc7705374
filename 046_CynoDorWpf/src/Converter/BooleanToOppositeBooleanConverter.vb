' Inverts a bound value in both binding directions, and the requested target type decides how. A
' Boolean is negated. A Nullable(Of Boolean) is negated only when it holds a value. A Visibility
' swaps Visible with Collapsed. Convert and ConvertBack share one private routine, so a two-way
' binding round-trips True and False unchanged.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter

    Public Class BooleanToOppositeBooleanConverter
        Implements IValueConverter

        Public Function Convert(
            value As Object,
            targetType As Type,
            parameter As Object,
            culture As CultureInfo) As Object _
            Implements IValueConverter.Convert
            Return ConvertToOpposite(value, targetType)
        End Function

        Public Function ConvertBack(
            value As Object,
            targetType As Type,
            parameter As Object,
            culture As CultureInfo) As Object _
            Implements IValueConverter.ConvertBack
            Return ConvertToOpposite(value, targetType)
        End Function

        ''' <summary>
        ''' Dispatches on targetType, not on the runtime type of value, so the binding's target
        ''' property decides the result; any other target type throws.
        ''' </summary>
        Private Function ConvertToOpposite(value As Object, targetType As Type) As Object
            If targetType Is GetType(Boolean) Then
                Return Not CType(value, Boolean)
            ElseIf targetType Is GetType(Nullable(Of Boolean)) Then
                Dim b As Nullable(Of Boolean) = CType(value, Nullable(Of Boolean))
                If b.HasValue Then
                    Return Not b.Value
                Else
                    ' A Nothing stays Nothing instead of being turned into True or False.
                    Return b
                End If
            ElseIf targetType Is GetType(Visibility) Then
                Select Case CType(value, Visibility)
                    Case Visibility.Visible
                        Return Visibility.Collapsed

                    Case Visibility.Hidden, Visibility.Collapsed
                        Return Visibility.Visible

                End Select
            Else
                Throw New InvalidOperationException("The target must be a Boolean or Nullable(Of Boolean) or Visibility")
            End If
            Return Nothing
        End Function
    End Class
End Namespace
