' Keeps the address configuration entry of one user, picked by its AddressItemID, and passes
' changes of its Enabled flag on to that user. ReloadAddressConfigItem is the only code that sets
' and subscribes to the entry, and it needs SelectedUser set first.
Imports CynoDor.Project.Management.Client.My
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.ManagementData.Context

Namespace UserManagement.ViewModel
    Public Class UserAddressConfigControlVM : Inherits CalcIngBaseViewModel


        Public Property AddressConfigItem As AddressItemConfiguration
        Public Property SelectedUser As User


        Public Sub New()

        End Sub

        Public Sub ReloadAddressConfigItem(addressItemID As Integer)
            ' Unsubscribing first keeps the previous entry from still calling this view model and
            ' from keeping it alive.
            If AddressConfigItem IsNot Nothing Then RemoveHandler AddressConfigItem.PropertyChanged, AddressOf AddressConfigItem_PropertyChanged
            AddressConfigItem = (From config In SelectedUser.AddressConfiguration Where config.AddressItemID = addressItemID).FirstOrDefault()
            AddHandler AddressConfigItem.PropertyChanged, AddressOf AddressConfigItem_PropertyChanged
            ' The auto-property raises no notification of its own, so bindings on it refresh only
            ' through this call.
            OnPropertyChanged("AddressConfigItem")
        End Sub

        Private Sub AddressConfigItem_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            ' Only an Enabled change is passed to the user; other property changes are ignored
            ' here.
            If e.PropertyName.Equals("Enabled") Then
                SelectedUser.RaiseFirstPropertyChanged()
            End If
        End Sub
    End Class
End Namespace
