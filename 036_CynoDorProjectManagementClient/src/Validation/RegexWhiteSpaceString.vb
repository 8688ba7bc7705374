' WPF validation rule that rejects anything that is not a string with at least one non-whitespace
' character, returning Message as the error; e.g. "  " and a non-string value fail, while " a "
' passes.
Imports System.Globalization
Imports System.Windows.Controls

Namespace Validation
Public Class RegexWhiteSpaceString : Inherits ValidationRule
    Public Property Message As String
    Public Overrides Function Validate(value As Object,
    cultureInfo As CultureInfo) As ValidationResult

        Dim inputString = TryCast(value, String)

        If inputString Is Nothing OrElse inputString.Length = 0 Then
            Return New ValidationResult(False, Message)
        ElseIf inputString.Length > 0 AndAlso inputString.Trim.Length = 0 Then
            Return New ValidationResult(False, Message)
        End If


        Return New ValidationResult(True, Nothing)
    End Function

    Public Sub New()

    End Sub
End Class
End Namespace
