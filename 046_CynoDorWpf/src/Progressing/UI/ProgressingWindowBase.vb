' Base for the progress windows. Each subclass supplies its view model through CreateViewModel;
' the model is created lazily and used as DataContext. Closing is gated by a flag: the Closing
' handler cancels every close until the shadowing Close clears the flag. Close then either asks
' the view model to prepare a user close or closes directly and marks the worker idle.
Imports CynoDor.Wpf.Progressing.Model
Imports CynoDor.Wpf.Progressing.Viewmodel
Imports System.ComponentModel
Imports System.Windows

Namespace Progressing.UI
Public MustInherit Class ProgressingWindowBase
    Inherits Window

    Public Sub New()
        ' Reading ViewModel here runs the subclass's CreateViewModel override before the subclass
        ' constructor body runs. It also ensures _viewModel is set before Worker and
        ' ConfirmClosing read it.
        DataContext = ViewModel
    End Sub

    ''' <summary>
    ''' This uses Shadows, not Overrides. A call through a Window-typed reference reaches
    ''' Window.Close and is cancelled while the flag is still True.
    ''' </summary>
    Public Shadows Sub Close()
        _doNotCloseWindow = False

        If ConfirmClosing Then
            ViewModel.PrepareClosingByUser()
        Else
            MyBase.Close()
            Worker.IsBusy = False
        End If

    End Sub

    Protected Sub Window_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        e.Cancel = _doNotCloseWindow

    End Sub

    Protected Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub

    Protected _doNotCloseWindow As Boolean = True

    Protected _viewModel As ProgressingWindowModelBase
    Protected MustOverride Function CreateViewModel() As ProgressingWindowModelBase
    Public ReadOnly Property ViewModel As ProgressingWindowModelBase
        Get
            If IsNothing(_viewModel) Then
                _viewModel = CreateViewModel()
            End If

            Return _viewModel
        End Get
    End Property

    Public Property Worker As ProgressingWorkerBase
        Get
            Return _viewModel.Worker
        End Get
        Set(ByVal value As ProgressingWorkerBase)
            _viewModel.Worker = value
        End Set
    End Property

    Public Property ConfirmClosing As Boolean
        Get
            Return _viewModel.ConfirmClosing
        End Get
        Set(value As Boolean)
            _viewModel.ConfirmClosing = value
        End Set
    End Property

    Public Property AllowCancel As Boolean
        Get
            Return ViewModel.AllowCancel
        End Get
        Set(value As Boolean)
            ViewModel.AllowCancel = value
        End Set
    End Property


End Class
End Namespace
