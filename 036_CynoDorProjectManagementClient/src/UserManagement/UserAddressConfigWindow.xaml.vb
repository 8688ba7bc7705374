' Opens a window holding twenty address configuration controls, uc1 to uc20, and hands all of them
' the same user.
Imports CynoDor.Project.ManagementData

Namespace UserManagement

    Public Class UserAddressConfigWindow

        ''' <summary>
        ''' Every control's view model must have SelectedUser before its AddressItemID changes,
        ''' because the reload reads SelectedUser.AddressConfiguration.
        ''' </summary>
        Public Sub New(selectedUser As User)
            InitializeComponent()
            ' All twenty view models share one User instance, so an Enabled change on any entry
            ' reaches that same object.
            uc1.ViewModel.SelectedUser = selectedUser
            uc2.ViewModel.SelectedUser = selectedUser
            uc3.ViewModel.SelectedUser = selectedUser
            uc4.ViewModel.SelectedUser = selectedUser
            uc5.ViewModel.SelectedUser = selectedUser
            uc6.ViewModel.SelectedUser = selectedUser
            uc7.ViewModel.SelectedUser = selectedUser
            uc8.ViewModel.SelectedUser = selectedUser
            uc9.ViewModel.SelectedUser = selectedUser
            uc10.ViewModel.SelectedUser = selectedUser
            uc11.ViewModel.SelectedUser = selectedUser
            uc12.ViewModel.SelectedUser = selectedUser
            uc13.ViewModel.SelectedUser = selectedUser
            uc14.ViewModel.SelectedUser = selectedUser
            uc15.ViewModel.SelectedUser = selectedUser
            uc16.ViewModel.SelectedUser = selectedUser
            uc17.ViewModel.SelectedUser = selectedUser
            uc18.ViewModel.SelectedUser = selectedUser
            uc19.ViewModel.SelectedUser = selectedUser
            uc20.ViewModel.SelectedUser = selectedUser
        End Sub
    End Class
End Namespace
