' Hosts the management main window, whose lazily created view model drives login visibility, help,
' about and window closing. The constructor restores the saved window position, binds the view
' model and subscribes to its close and lock/unlock events; any failure there is shown and the
' window closes. While the view model has set the lock flag, Closing is cancelled with a message,
' and on closing the startup tab and window position are saved.
Imports System.ComponentModel
Imports System.Windows
Imports CynoDor.Project.Management

Partial Public Class MainWindow

  Public Sub New()
    InitializeComponent()
    Try
      [Shared].Helper.RestoreWindowStartupLocation(Me)

      DataContext = ViewModel
      AddHandler Closing, AddressOf Form_Closing
      AddHandler ViewModel.DoCloseWindow, AddressOf viewmodel_DoCloseWindow
      AddHandler ViewModel.DoLockClosingForm, AddressOf viewmodel_DoLockClosingForm
      AddHandler ViewModel.DoUnlockClosingForm, AddressOf viewmodel_DoUnLockClosingForm
    Catch ex As Exception
      Fehler.Message.Show(ex)
      Close()
    End Try

  End Sub
  Private _doNotCloseForm As Boolean = False
  Private _viewModel As Management.Client.ViewModel.MainWindowManagement

  ''' <summary>
  ''' Created on first access with Owner set to this window, so the constructor's DataContext
  ''' assignment is what creates it.
  ''' </summary>
  Private ReadOnly Property ViewModel() As ViewModel.MainWindowManagement
    Get
      If _viewModel.IsNull Then _viewModel = New ViewModel.MainWindowManagement With {.Owner = Me}
      Return _viewModel
    End Get
  End Property

  Private Sub WindowKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
    Try
      Select Case e.Key
        Case Input.Key.F1
          ViewModel.ShowHelp()
        Case Input.Key.F2
          ViewModel.ShowAbout()
      End Select
    Catch ex As Exception
      Fehler.Message.Show(ex)
    End Try
  End Sub

  Private Sub MainWindowClosing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    Try
      ViewModel.SaveUserStartupTab()
      [Shared].Helper.SaveWindowStartupLocation(Me)
    Catch ex As Exception
      Fehler.Message.Show(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Raised by the login control once its view model collapses it; collapsing here hides the login
  ''' area in the bound view model.
  ''' </summary>
  Private Sub LoginCtlLoginSuccessful(sender As Object) Handles LoginCtl.LoginSuccessful
    Try
      ViewModel.LoginControlVisibility = Visibility.Collapsed
    Catch ex As Exception
      Fehler.Message.Show(ex)
    End Try
  End Sub


  Private Sub viewmodel_DoCloseWindow()
    window.Close()
    Me.Finalize()
    GC.Collect()
  End Sub

  Private Sub viewmodel_DoLockClosingForm()
    _doNotCloseForm = True
  End Sub

  Private Sub viewmodel_DoUnLockClosingForm()
    _doNotCloseForm = False
  End Sub

  Private Sub Form_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)
    If _doNotCloseForm Then
      e.Cancel = True
      [Shared].Helper.MessageBoxOk("Sie können CynoDor Management nicht beenden solange Dateien heruntergeladen werden!", SharedUI.Windows.TaskDialog.TaskDialogIcon.Ausrufezeichen)
    End If
  End Sub

End Class
