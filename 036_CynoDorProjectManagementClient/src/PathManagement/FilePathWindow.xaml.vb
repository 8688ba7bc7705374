Imports CynoDor.Project.Management.Client.PathManagement.ViewModel

Namespace PathManagement
  ''' <summary>
  ''' Dialog for adding or editing a file path; OK saves through FilePathWindowVM and closes.
  ''' </summary>
  Partial Public Class FilePathWindow

    Private _viewModel As FilePathWindowVM

    Public Sub New(item As FilePathVI)
      InitializeComponent()
      _viewModel = New FilePathWindowVM(item)
      DataContext = _viewModel
      AddHandler _viewModel.CloseDialog, Sub(dlgOk) DialogResult = dlgOk
    End Sub

    Public ReadOnly Property ViewModel As FilePathWindowVM
      Get
        Return _viewModel
      End Get
    End Property

  End Class
End Namespace
