Imports CynoDor.Project.Management.Client.UserManagement.ViewModel
Imports CynoDor.Project.ManagementData

Namespace UserManagement
  ''' <summary>
  ''' Dialog for a new user's login and password, or a new password of an existing user
  ''' (NewPasswordWindowVM does the checks and the change).
  ''' </summary>
  Partial Public Class NewPasswordWindow

    Public ReadOnly Property ViewModel As NewPasswordWindowVM

    Public Sub New(usr As User, mode As NewPasswordWindowVM.Mode)
      InitializeComponent()
      ViewModel = New NewPasswordWindowVM(usr, mode)
      DataContext = ViewModel
    End Sub

    ''' <summary>
    ''' The command has run the change when OK is clicked; the dialog then closes with True.
    ''' </summary>
    Private Sub OkClick(sender As Object, e As System.Windows.RoutedEventArgs)
      DialogResult = True
    End Sub

  End Class
End Namespace
