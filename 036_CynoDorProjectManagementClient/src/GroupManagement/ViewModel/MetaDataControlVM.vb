Imports System.Collections.ObjectModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace GroupManagement.ViewModel
  ''' <summary>
  ''' View model of the metadata grid of a group folder, group, table or user: the rows of
  ''' DataObjekt; editing a row opens the metadata window and reloads the rows after OK.
  ''' </summary>
  Public Class MetaDataControlVM
    Inherits ViewModelBase

    Public Event MetaDataChanged(data As Object)

    Public Property Type As MetaDataTable
    Public Property IsReadonlyControl As Boolean

    Private _dataObjekt As Object
    Public Property DataObjekt As Object
      Get
        Return _dataObjekt
      End Get
      Set(value As Object)
        _dataObjekt = value
        Refresh()
        RaisePropertyChanged("DataObjekt")
      End Set
    End Property

    Public ReadOnly Property MetaDataList As New ObservableCollection(Of Object)

    Private _selectedMetaDataItem As Object
    Public Property SelectedMetaDataItem As Object
      Get
        Return _selectedMetaDataItem
      End Get
      Set(value As Object)
        _selectedMetaDataItem = value
        RaisePropertyChanged("SelectedMetaDataItem")
      End Set
    End Property

    ''' <summary>
    ''' Reads the metadata rows of DataObjekt.
    ''' </summary>
    Public Sub Refresh()
      MetaDataList.Clear()
      If DataObjekt Is Nothing Then Return
      Using store = ApplicationInfo.GetInfo().ProjektManagementDataStore
        Dim rows As IEnumerable(Of Object) = Nothing
        Dim folder = TryCast(DataObjekt, GroupFolder)
        Dim grp = TryCast(DataObjekt, Group)
        Dim tbl = TryCast(DataObjekt, Table)
        Dim usr = TryCast(DataObjekt, User)
        If folder IsNot Nothing Then rows = store.GroupFolderMetaData.Where(Function(m) m.GroupFolder.GroupFolderID = folder.GroupFolderID).ToList()
        If grp IsNot Nothing Then rows = store.GroupMetaData.Where(Function(m) m.Group.GroupID = grp.GroupID).ToList()
        If tbl IsNot Nothing Then rows = store.TableMetaData.Where(Function(m) m.Table.TableID = tbl.TableID).ToList()
        If usr IsNot Nothing Then rows = store.UserMetaData.Where(Function(m) m.User.UserID = usr.UserID).ToList()
        If rows IsNot Nothing Then
          For Each row In rows
            MetaDataList.Add(row)
          Next
        End If
      End Using
    End Sub

    ''' <summary>
    ''' Opens the metadata window on the row; after OK the rows are read again.
    ''' </summary>
    Public Sub ExecuteEditMetaDataCommand(item As Object)
      If IsReadonlyControl OrElse item Is Nothing Then Return
      Dim category = CStr(CallByName(item, "Category", CallType.Get))
      Dim dlg As New MetaDataWindow(Type, DataObjekt, item, category)
      If Owner IsNot Nothing Then dlg.Owner = System.Windows.Window.GetWindow(Owner)
      If dlg.ShowDialog() = True Then
        Refresh()
        RaiseEvent MetaDataChanged(item)
      End If
    End Sub

  End Class
End Namespace
