' A window that uses a RelationPathWindowVM built from the given groups as its binding source, and
' selects all of a text box's text when it gets focus.
Imports System.Windows
Imports System.Windows.Controls

Public Class RelationPathWindow

    Public WithEvents ViewModel As ViewModel.RelationPathWindowVM
    Public Sub New(ByVal pGroups As List(Of CynoDor.Project.ManagementData.Group))

        ' Dieser Aufruf ist für den Designer erforderlich.
        Call InitializeComponent()
        Try
            ViewModel = New ViewModel.RelationPathWindowVM(pGroups)
            DataContext = ViewModel
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub


    Private Sub TextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        Dim tb As TextBox = TryCast(sender, TextBox)
        ' Queued on the dispatcher so SelectAll runs after focus handling finishes; selecting at
        ' once could be undone by the click that placed the caret.
        Dispatcher.BeginInvoke(New SelectAllDelegate(AddressOf SelectAll), tb)
    End Sub

    Private Delegate Sub SelectAllDelegate(ByVal tb As TextBox)

    Private Sub SelectAll(ByVal tb As TextBox)
        tb.SelectAll()
    End Sub

End Class
