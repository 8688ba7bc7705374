' Collects a registration key from the user and reports through DialogResult whether one was
' entered.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows
Imports CynoDor.Project.Management.Client.Fehler
Namespace Licenses
Public Class RegistrationWindow
#Region "Properties"
    Public Property RegistrationKey As String
#End Region

    Private Sub CmdOkClick(sender As Object, e As RoutedEventArgs) Handles cmdOk.Click
        Try
            Me.RegistrationKey = Me.txtRegistrationKey.Text.Trim()
            ' Whitespace-only input trims to an empty string, so the result is False and callers
            ' treat it as cancelled.
            Me.DialogResult = Not String.IsNullOrEmpty(Me.RegistrationKey)
            Me.Close()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

End Class
End Namespace
