' On load, sets the embedded manager to the admin context before refreshing every sub-control
' asynchronously.
Namespace Manager
Public Class ManagerMainControl
    Private Sub ManagerMainControlLoaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.ManagerControl.ContextType = ContextType.Admin
        Me.ManagerControl.RefreshAsync()
    End Sub
End Class
End Namespace
