' Code-behind for the SQL query view: after InitializeComponent it sets a lazily created
' SqlQueryControlVM as DataContext. Pressing F5 in the control runs that view model's query
' directly, without going through the RunCommand CanExecute check.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.Settings.ViewModel
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Shared.Tools
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Shared
Imports CynoDor.SharedUI.Dialogs


Namespace Settings
Partial Public Class SqlQueryControl
    Inherits UserControl

    Private _viewModel As SqlQueryControlVM

    Private ReadOnly Property ViewModel As SqlQueryControlVM
        Get
            If _viewModel Is Nothing Then
                _viewModel = New SqlQueryControlVM()
            End If

            Return _viewModel
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        Try
            DataContext = ViewModel
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub

    Private Sub SqlQueryControlKeyDown(sender As Object, e As KeyEventArgs) Handles SqlQueryControl.KeyDown
        Try
            ' F5 calls ExecuteQuery directly, so connection or SQL errors surface here and are
            ' shown as a message instead of escaping the key handler.
            If e.Key = Key.F5 Then
                ViewModel.ExecuteQuery()
            End If
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub
End Class
End Namespace
