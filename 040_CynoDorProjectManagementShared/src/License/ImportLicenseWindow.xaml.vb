' Modal dialog whose status bar shows the connection information; OK closes it with DialogResult
' True, and errors go to the application's message display.
Imports System.Windows

Namespace License
Public Class ImportLicenseWindow
  Public Sub New()
    Me.InitializeComponent()
    Try
      Me.txtStatusBar.Text = ApplicationInfo.GetInfo.ConnectionInfoString
    Catch ex As Exception
      ApplicationInfo.GetInfo.Message.Show(ex)
    End Try
  End Sub
  Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs)
    Try
      Me.DialogResult = True
      Me.Close()
    Catch ex As Exception
      ApplicationInfo.GetInfo.Message.Show(ex)
    End Try
  End Sub
End Class
End Namespace
