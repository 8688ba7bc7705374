Imports System.ComponentModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace UserManagement.ViewModel
  ''' <summary>
  ''' One row (Id 1..20) of the address configuration (table UserAddressDataConfig) in the address
  ''' window: its caption and default flag, saved as they change. (UserAddressConfigControlVM.vb
  ''' beside it is another product version and stays out of the build.)
  ''' </summary>
  Public Class UserAddressConfigControlVM
    Inherits ViewModelBase

    Public Property SelectedUser As User

    Private _addressConfigItem As UserAddressDataConfig
    Public Property AddressConfigItem As UserAddressDataConfig
      Get
        Return _addressConfigItem
      End Get
      Private Set(value As UserAddressDataConfig)
        _addressConfigItem = value
        RaisePropertyChanged("AddressConfigItem")
      End Set
    End Property

    ''' <summary>
    ''' Loads the row with this Id; later edits of the row are written back at once.
    ''' </summary>
    Public Sub ReloadAddressConfigItem(addressItemID As Integer)
      If AddressConfigItem IsNot Nothing Then RemoveHandler AddressConfigItem.PropertyChanged, AddressOf AddressConfigItem_PropertyChanged
      Using store = ApplicationInfo.GetInfo.ProjektManagementDataStore
        AddressConfigItem = store.UserAddressDataConfig.FirstOrDefault(Function(a) a.Id = addressItemID)
        If AddressConfigItem IsNot Nothing Then store.Detach(AddressConfigItem)
      End Using
      If AddressConfigItem IsNot Nothing Then AddHandler AddressConfigItem.PropertyChanged, AddressOf AddressConfigItem_PropertyChanged
    End Sub

    Private Sub AddressConfigItem_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
      Save()
    End Sub

    ''' <summary>
    ''' Writes caption and default flag of the row.
    ''' </summary>
    Public Sub Save()
      Dim id = AddressConfigItem.Id
      Using store = ApplicationInfo.GetInfo.ProjektManagementDataStore
        Dim row = store.UserAddressDataConfig.First(Function(a) a.Id = id)
        row.Name = AddressConfigItem.Name
        row.Default = AddressConfigItem.Default
        store.SaveChanges()
      End Using
    End Sub

  End Class
End Namespace
