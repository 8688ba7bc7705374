' Turns a control's collection of validation errors into display text, and is also a markup
' extension, so XAML can create it inline without a resource entry.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Converter

    <ValueConversion(GetType(ReadOnlyObservableCollection(Of ValidationError)), GetType(String))>
    Public Class ValidationErrorsToStringConverter
        Inherits System.Windows.Markup.MarkupExtension
        Implements IValueConverter

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return New ValidationErrorsToStringConverter
        End Function

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim validationErrors = TryCast(value, ReadOnlyObservableCollection(Of ValidationError))
            If validationErrors Is Nothing Then
                Return String.Empty
            Else
                ' The first error whose exception carries an inner exception wins outright, and
                ' only that inner message is shown, ahead of every other error.
                For Each err As ValidationError In validationErrors
                    If err.Exception.IsNotNull AndAlso err.Exception.InnerException.IsNotNull Then
                        Return err.Exception.InnerException.Message
                    End If
                Next
                ' Otherwise each ErrorContent is taken as a string and the texts are joined with
                ' line feeds; content that is not a string becomes Nothing, which String.Join
                ' writes as an empty line.
                Return String.Join(vbLf, (From e In validationErrors Select TryCast(e.ErrorContent, String)).ToArray)
            End If
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
