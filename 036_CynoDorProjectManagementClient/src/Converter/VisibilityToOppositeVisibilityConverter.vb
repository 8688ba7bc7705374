' Swaps Visibility in both binding directions: Visible becomes Collapsed, and Collapsed or Hidden
' become Visible, so Hidden is lost on a round trip. Both directions share one helper that
' requires a Visibility target type.
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
  Public Class VisibilityToOppositeVisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type,
                            parameter As Object,
                            culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
      Return ConvertToOpposite(value, targetType)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type,
                                parameter As Object,
                                culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return ConvertToOpposite(value, targetType)
    End Function

    Private Function ConvertToOpposite(value As Object, targetType As Type) As Object
      ' The check is on targetType, not on the value, so binding to a non-Visibility property
      ' throws InvalidOperationException, also in ConvertBack.
      If targetType Is GetType(Visibility) Then
        Select Case DirectCast(value, Visibility)
          Case Visibility.Collapsed, Visibility.Hidden : Return Visibility.Visible
          Case Visibility.Visible : Return Visibility.Collapsed
        End Select
      Else
        Throw New InvalidOperationException("The target must be a Visibility")
      End If
      ' Reached only for a value outside the three defined Visibility members.
      Return Nothing
    End Function
  End Class
End Namespace
