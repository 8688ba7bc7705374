' Details dialog that takes its view model from the DataContext created in XAML, fills its
' description, detail lines and footer from the constructor arguments, and sets the title on the
' window itself.
Namespace Windows

Public Class MessageBoxDetails
  Private ReadOnly Property VM As ViewModel.MessageBoxDetailsVM

  Public Sub New(ByVal title As String, details As List(Of String), description As String, footer As String)

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Try
      _VM = CType(DataContext, CynoDor.Project.Management.Client.Windows.ViewModel.MessageBoxDetailsVM)
      Me.Title = title
      VM.Description = description
      VM.Details = details
      VM.Footer = footer
    Catch ex As Exception
      Fehler.Message.Show(ex)
    End Try
  End Sub

  Private Sub ButtonCloseClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
    Try
      Close()
    Catch ex As Exception
      Fehler.Message.Show(ex)
    End Try
  End Sub

End Class
End Namespace
