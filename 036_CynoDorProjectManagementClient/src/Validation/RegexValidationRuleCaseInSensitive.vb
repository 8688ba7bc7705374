' WPF validation rule that matches Pattern without regard to case. With Negating set the result is
' inverted, so a value fails when it contains a match. A null value fails in both modes.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Controls

Namespace Validation
Public Class RegexValidationRuleCaseInSensitive : Inherits ValidationRule
    Private _pattern As String
    Public Property Pattern As String
        Get
            Return _pattern
        End Get
        Set(value As String)
            _pattern = value
            _regex = New Regex(_pattern, RegexOptions.IgnoreCase)
        End Set
    End Property


    Private _regex As Regex

    Public Property Message As String

    Public Sub New()
        Negating = False
    End Sub

    ''' <summary>
    ''' Führt eine Überprüfung auf negative Ergebnisse aus
    ''' </summary>
    ''' <returns></returns>
    Public Property Negating As Boolean

    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
        If Not Negating Then
            If value Is Nothing OrElse Not _regex.Match(value.ToString()).Success Then
                Return New ValidationResult(False, Message)
            End If
            Return New ValidationResult(True, Nothing)
        Else
            ' This branch parses Pattern again on each call and adds IgnorePatternWhitespace, so
            ' unescaped spaces in the pattern are ignored here but not in normal mode. For
            ' example, the pattern "^admin$" rejects "Admin" and accepts "user".
            If value Is Nothing OrElse Regex.IsMatch(value.ToString(), Pattern, RegexOptions.IgnoreCase Or RegexOptions.IgnorePatternWhitespace) Then
                Return New ValidationResult(False, Message)
            End If
            Return New ValidationResult(True, Nothing)
        End If


    End Function
End Class
End Namespace
