' Swaps Visibility in both binding directions through one shared routine: Visible becomes
' Collapsed, and Hidden or Collapsed become Visible.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter

    Public Class VisibilityToOppositeVisibilityConverter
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
        ''' Requires a target property of type Visibility and throws otherwise. Hidden and Collapsed
        ''' both map to Visible, so a round trip is not exact: Hidden converts to Visible and back
        ''' to Collapsed. Values outside the three cases fall through to Nothing.
        ''' </summary>
        Private Function ConvertToOpposite(value As Object, targetType As Type) As Object
            If targetType Is GetType(Visibility) Then
                Select Case CType(value, Visibility)
                    Case Visibility.Visible
                        Return Visibility.Collapsed

                    Case Visibility.Hidden, Visibility.Collapsed
                        Return Visibility.Visible

                End Select
            Else
                Throw New InvalidOperationException("The target must be a Visibility")
            End If

            Return Nothing
        End Function
    End Class
End Namespace
