Imports System.Text.RegularExpressions

Namespace CynoDor.Tools

    Public Class RegExp

        Public Shared Function IsHyperLink(ByVal strIn As String) As Boolean
            If strIn.StartsWith("http://") Or strIn.StartsWith("https://") _
            Or strIn.StartsWith("www.") Or strIn.StartsWith("ftp://") _
            Or strIn.StartsWith("ftp.") Then
                Return True
            End If
            Return False
        End Function

        Public Shared Function IsLocalPath(ByVal strIn As String) As Boolean
            ' Requires the colon at index 1. The pattern is unanchored, so "C:\temp" matches but
            ' "C:temp" does not.
            If strIn.IndexOf(":") = 1 Then
                Return Regex.IsMatch(strIn, "([a-zA-Z]\:\\)")
            End If
            Return False
        End Function

        Public Shared Function IsNetworkPath(ByVal strIn As String) As Boolean
            If strIn.StartsWith("\\") Then
                Return Regex.IsMatch(strIn, "(\\\\[a-zA-Z])")
            End If
            Return False
        End Function

        Public Shared Function IsRegularPath(ByVal strIn As String) As Boolean
            ' Anchored only at the start. The path must begin with a drive letter and colon, "\\"
            ' plus a word-character name (optionally with one hyphen), or "\\" plus four dotted
            ' numbers from 0 to 255, followed by a backslash and a segment starting with a word
            ' character.
            Return Regex.IsMatch(strIn, "^((([a-zA-Z]:)|(\\{2}\w+)|(\\{2}\w+-\w+)|(\\{2}(?:(?:25[0-5]|2[0-4]\d|[01]\d\d|\d?\d)(?(?=\.?\d)\.)){4}))(\\(\w[\w ]*)))")
        End Function

        Public Shared Function IsInteger(ByVal strIn As String) As Boolean
            If strIn = Nothing Or strIn = "" Then Return False
            ' \z anchors at the very end, so a trailing newline is rejected. One leading minus is
            ' allowed, and there is no range check, so "99999999999" gives True.
            Return Regex.IsMatch(strIn, "^-?[0-9]+\z")
        End Function

        ''' <summary>
        ''' Prüft ob der Übergabeparameter ANY Leerzeichen und Sonderzeichen enthält
        ''' </summary>
        ''' <param name="strIn"></param>
        Public Shared Function EnthaeltLeerUndSonderzeichen(ByVal strIn As String) As Boolean
            ' True as soon as one character is neither an ASCII letter, a digit, an umlaut, ß nor
            ' an underscore; spaces count.
            Return Regex.IsMatch(strIn, "[^a-zA-Z0-9äÄöÖüÜß_]")
        End Function

        ''' <summary>
        ''' Ersetzt alle Zeichen außer Zahlen, Buchstaben, Unterstrich, Punkt und Leerzeichen durch einen Unterstrich
        ''' </summary>
        ''' <param name="strIn"></param>
        Public Shared Function BereinigeDateinamen(ByVal strIn As String) As String
            ' Unlike the check above, dots and spaces are kept, so "a b.txt" stays unchanged.
            Return Regex.Replace(strIn, "[^a-zA-Z0-9äÄöÖüÜß_. ]", "_")
        End Function

        Public Shared Function IsAlphaNumeric(ByVal strIn As String) As Boolean
            ' The class is unanchored, so one listed character anywhere in the input is enough for
            ' True.
            Return Regex.IsMatch(strIn, "[0-9a-zA-ZäÄöÖüÜ+-/*~°!""§$%&/()=?²³{}\<>|.,:;@€µ'#*+_`´àáèéòóúùÁÀÉÈÒÓÚÙìíÍÌ]")
        End Function

    End Class


End Namespace
