' Base window that refuses every close request until its own Close is called, and routes
' confirmation through a view model. The derived class creates the view model lazily; it is bound
' as DataContext and holds the worker and the ConfirmClosing and AllowCancel settings.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel

Imports CynoDor.UpdateBaseLib.Progressing.ViewModel
Imports CynoDor.UpdateBaseLib.Progressing.Model


Namespace Progressing.UI
Public MustInherit Class ProgressingWindowBase
    Inherits Window

#Region " Private "
    ''' <summary>
    ''' While True, Window_Closing cancels every close, including one from the title bar button.
    ''' </summary>
    Protected _doNotCloseWindow As Boolean = True
    Protected _viewModel As ProgressingWindowModelBase

#End Region

#Region " Konstruktor "
    Public Sub New()
        MyBase.New()
        AddHandler Me.Closing, AddressOf Window_Closing
        ' Reading ViewModel calls CreateViewModel inside the base constructor, before any derived
        ' constructor body runs, so overrides must not depend on state set there.
        Me.DataContext = Me.ViewModel
    End Sub
#End Region

#Region " ViewModel "

    Public ReadOnly Property ViewModel As ProgressingWindowModelBase
        Get
            If IsNothing(_viewModel) Then
                _viewModel = CreateViewModel()
            End If
            Return _viewModel
        End Get
    End Property

    Protected MustOverride Function CreateViewModel() As ProgressingWindowModelBase
#End Region

#Region " ViewModel_Refresh "
    Public Property Worker() As ProgressingWorkerBase
        Get
            ' Reads the field directly; it is already set because the constructor read ViewModel.
            Return _viewModel.Worker
        End Get
        Set(ByVal value As ProgressingWorkerBase)
            _viewModel.Worker = value
        End Set
    End Property

#End Region

#Region " Properties "

    Public Shadows Sub Close()
        _doNotCloseWindow = False
        ' With ConfirmClosing the window stays open, but the flag is already cleared, so a later
        ' close from the view model succeeds.
        If Me.ConfirmClosing Then
            'don't close window, but allow window.close() from ViewModel
            Me.ViewModel.PrepareClosingByUser()
            Return
        Else
            'after ConfirmClosing we can now close the window despite the property set
            MyBase.Close()
            ' Clearing the worker's shadowed busy flag releases a handler loop waiting for
            ' completion.
            Me.Worker.IsBusy = False
        End If
    End Sub

    Public Property ConfirmClosing() As Boolean
        Get
            Return _viewModel.ConfirmClosing
        End Get
        Set(ByVal value As Boolean)
            _viewModel.ConfirmClosing = value
        End Set
    End Property

    Public Property AllowCancel() As Boolean
        Get
            Return Me.ViewModel.AllowCancel
        End Get
        Set(ByVal value As Boolean)
            Me.ViewModel.AllowCancel = value
        End Set
    End Property
#End Region

#Region " Events "

    Protected Sub Window_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        e.Cancel = _doNotCloseWindow
    End Sub

    Protected Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

#End Region
End Class


End Namespace
