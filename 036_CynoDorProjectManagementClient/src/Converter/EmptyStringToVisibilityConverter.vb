' Shows an element when the bound value is a non-empty string and collapses it otherwise.
Imports System.Windows
Imports System.Windows.Data
Imports CynoDor.Project.Extensions

Namespace Converter
    Partial Public Class EmptyStringToVisibilityConverter
        Implements IValueConverter

        Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert


            ' A value that is not a string becomes Nothing here, and that Nothing is what
            ' IsNotEmpty then tests.
            Dim strvalue As String = TryCast(value, String)
            Return If(strvalue.IsNotEmpty(), System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed)

        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
