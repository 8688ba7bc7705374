' Login panel whose view model holds the name and password and signals success by collapsing
' itself. The control watches that view model's PropertyChanged, copies the collapsed visibility
' onto itself and raises LoginSuccessful to the host window. Keyboard focus starts in the name
' box, and a password box that already holds text selects that text when it gains focus.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.ViewModel

Partial Public Class LoginControl

  Public Event LoginSuccessful(ByVal sender As Object)

  Public Sub New()
    InitializeComponent()
    Try
      DataContext = ViewModel
    Catch ex As Exception
      Fehler.Message.Show(ex)
    End Try
  End Sub

  Private WithEvents _viewModel As LoginControlVM

  Private ReadOnly Property ViewModel() As LoginControlVM
    Get
      ' Built lazily with this control passed in; the constructor's DataContext assignment
      ' triggers the creation, and a failure there is shown rather than thrown.
      If _viewModel.IsNull Then _viewModel = New LoginControlVM(Me)
      Return _viewModel
    End Get
  End Property

  Public ReadOnly Property Username As String
    Get
      Return ViewModel.LoginName
    End Get
  End Property

  Private Sub ViewmodelPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles _viewModel.PropertyChanged
    Select Case e.PropertyName
      Case "MyVisibility"
        ' Only a change to Collapsed counts as success; other visibility values are ignored.
        If ViewModel.MyVisibility = Visibility.Collapsed Then
          Visibility = ViewModel.MyVisibility
          RaiseEvent LoginSuccessful(Me)
        End If
      Case Else
    End Select
  End Sub

  Private Sub LoginControlLoaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    Input.Keyboard.Focus(txtName)
  End Sub

  ''' <summary>
  ''' A PasswordBox offers no binding, so its text reaches the view model here.
  ''' </summary>
  Private Sub PwbPasswordChanged(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles pwbPassword.PasswordChanged
    ViewModel.Password = pwbPassword.Password
  End Sub

  Private Sub TxtPasswordGotKeyboardFocus(ByVal sender As System.Object, ByVal e As KeyboardFocusChangedEventArgs) Handles pwbPassword.GotKeyboardFocus
    If pwbPassword.IsNotNull AndAlso pwbPassword.Password.IsNotEmpty Then
      ' After a short sleep on a worker thread, SelectAll is marshalled through the Dispatcher,
      ' since the PasswordBox may only be touched on the UI thread.
      Dim t As New Thread(
        Sub()
          ' Neuer Thread
          ' ein wenig warten (Thread.Sleep(10)
          Thread.Sleep(10)
          'und dann Text komplett Selektieren
          pwbPassword.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New Action(Sub() pwbPassword.SelectAll()))
        End Sub)
      t.Start()
    End If
  End Sub

End Class
