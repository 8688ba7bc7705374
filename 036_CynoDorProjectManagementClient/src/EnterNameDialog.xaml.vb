Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports CynoDor.Project.Management.Client.ViewModel
''' <summary>
''' Interaction logic for EnterNameDialog.xaml
''' </summary>
Public Class EnterNameDialog

  Private WithEvents _viewModel As EnterNameDialogModel
  Public ReadOnly Property ViewModel As EnterNameDialogModel
    Get
      Return _viewModel
    End Get
  End Property
  Public Property AllowOverride As Boolean
  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()
    AllowOverride = True
    ' Add any initialization after the InitializeComponent() call.
    _viewModel = New EnterNameDialogModel
    ' Copied once here, so later changes to the dialog's AllowOverride do not reach the view
    ' model.
    _viewModel.AllowOverride = AllowOverride
    DataContext = _viewModel

    ' Focus is set after a short pause on a background thread and passed back through the
    ' Dispatcher, so it happens after the window has finished building.
    Dim t As New System.Threading.Thread(
    Sub()
      'Neuer Thread
      'ein wenig warten (Thread.Sleep(10)
      Thread.Sleep(10)
      'und dann Fokus über den Dispatcher zuweisen
      txtbox.Dispatcher.BeginInvoke(
        System.Windows.Threading.DispatcherPriority.Normal,
        New Action(Sub()
                     txtbox.Focus()
                   End Sub))
    End Sub)
    t.Start()
  End Sub

  Private Sub _viewModel_OKButton_Click() Handles _viewModel.OKButton_Click
    ' Setting DialogResult closes the dialog and makes ShowDialog return True.
    DialogResult = True
  End Sub

  Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
    DialogResult = False
  End Sub

  Private Sub TextBox_KeyUp(sender As Object, e As Input.KeyEventArgs)
    If e.Key = Input.Key.Enter Then
      ' Enter confirms only when the view model reports no error.
      If ViewModel.CanOkCommandExecute = True Then
        ViewModel.OkCommandExecute()
      End If
    ElseIf e.Key = Input.Key.Escape Then
      DialogResult = False
    End If
  End Sub
End Class
