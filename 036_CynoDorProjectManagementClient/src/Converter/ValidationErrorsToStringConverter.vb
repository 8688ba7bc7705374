' Turns a WPF Validation.Errors collection into one display string. It prefers the inner exception
' message of the first exception-based error, and otherwise joins each error's string content with
' line feeds. As a markup extension it can be created inline in XAML.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Markup

Namespace Converter
  <ValueConversion(GetType(ReadOnlyObservableCollection(Of ValidationError)), GetType(String))>
  Public Class ValidationErrorsToStringConverter
    Inherits MarkupExtension
    Implements IValueConverter

    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
      Return New ValidationErrorsToStringConverter()
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      Dim errColl = TryCast(value, ReadOnlyObservableCollection(Of ValidationError))

      If errColl Is Nothing Then Return String.Empty

      For Each ex In errColl
        ' The first error whose exception wraps an inner exception wins, and the other errors are
        ' dropped.
        If ex.Exception.IsNotNull AndAlso ex.Exception.InnerException.IsNotNull Then
          Return ex.Exception.InnerException.Message
        End If
      Next

      ' ErrorContent that is not a String contributes Nothing, which String.Join writes as an
      ' empty line.
      Return String.Join(vbLf, errColl.Select(Function(e) TryCast(e.ErrorContent, String)).ToArray())
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Throw New NotImplementedException()
    End Function
  End Class
End Namespace
