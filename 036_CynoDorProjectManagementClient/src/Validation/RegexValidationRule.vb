' WPF validation rule that passes a value only when its string form contains a match for Pattern;
' a null value fails with Message as the error.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Controls

Namespace Validation
Public Class RegexValidationRule : Inherits ValidationRule
    Private _pattern As String
    Public Property Pattern As String
        Get
            Return _pattern
        End Get
        Set(value As String)
            _pattern = value
            ' The regex is compiled when Pattern is set, so Pattern must be assigned before
            ' Validate runs. Match is unanchored, so use ^ and $ to require the whole value to
            ' match.
            _regex = New Regex(_pattern)
        End Set
    End Property


    Private _regex As Regex

    Public Property Message As String

    Public Sub New()

    End Sub

    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As System.Windows.Controls.ValidationResult
        If value Is Nothing OrElse Not _regex.Match(value.ToString()).Success Then
            Return New ValidationResult(False, Message)
        End If
        Return New ValidationResult(True, Nothing)
    End Function
End Class
End Namespace
