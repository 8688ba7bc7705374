' Dialog code-behind that lazily creates a LinkManagerWindowVM as DataContext; the view model's
' CloseWindowOK event sets DialogResult True and closes the window, and Refresh forwards to the
' view model.
Imports System.Windows

Namespace Manager
Partial Public Class LinkManagerWindow


    Private WithEvents _viewModel As ViewModel.LinkManagerWindowVM
    Public ReadOnly Property ViewModel As ViewModel.LinkManagerWindowVM
        Get
            If (_viewModel Is Nothing) Then
                _viewModel = New ViewModel.LinkManagerWindowVM()
            End If
            Return _viewModel
        End Get
    End Property


    Public Sub New()
        InitializeComponent()
        DataContext = ViewModel
    End Sub


    Private Sub ViewModelCloseWindowOK() Handles _viewModel.CloseWindowOK
        DialogResult = True
        Close()
    End Sub

    Public Sub Refresh()
        If ViewModel.IsNotNull Then
            ViewModel.Refresh()
        End If
    End Sub


End Class
End Namespace
