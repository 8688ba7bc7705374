' Manages metadata entries for groups and group folders. It reloads a group's visible entries into
' MetaDataList, adds and edits group entries, and saves renamed or reset folder entries. Each
' write goes through the data store or its business layer, then reloads the list and reselects the
' affected item by key or ID, so the selection points at a freshly loaded object. Any exception is
' caught and shown through Message.Show instead of being passed on.
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports System.Data.Entity
Imports CynoDor.Shared.Error
Imports Message = CynoDor.Project.Management.Client.Fehler.Message

Namespace GroupManagement.ViewModel
  Partial Public Class MetaDataWindowVM
    Inherits CynoDor.SharedUI.ViewModel.ViewModelBase
    Implements CynoDor.SharedUI.AutoComplete.Providers.IAutoCompleteDataProvider

#Region "Methoden"

    ''' <summary>
    ''' With no pending name in SelectedMetaDataItemName, the item is saved either with the default
    ''' value and category of a matching visible MetaDataConfig entry (when valuechanged is False)
    ''' or as it stands. With a pending name that differs from the key, the item is renamed and
    ''' saved.
    ''' </summary>
    Private Sub SaveGroupFolderMetaDataChanges(valuechanged As Boolean)
      Try
        Using pmdata As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
          Dim foldermetadata As GroupFolderMetaData = CType(SelectedMetaDataItem, GroupFolderMetaData)
          ' Key and Type are lowercased so the config lookup below matches names
          ' case-insensitively, e.g. key "Owner" matches config name "owner".
          Dim oldkey As String = foldermetadata.Key.ToLower
          Dim metadatatype As String = Type.ToString.ToLower
          If SelectedMetaDataItemName Is Nothing Then
            Using metastore = ApplicationInfo.GetInfo().ProjektManagementDataStore
              Dim dbmetadata =
                metastore.MetaDataConfig.Where(Function(mdc) mdc.Typ.ToLower = metadatatype And mdc.Hide = False And mdc.Name.ToLower = oldkey).OrderBy(Function(mdc) mdc.Name).Select(Function(mdc) mdc).FirstOrDefault
              If dbmetadata.IsNotNull And valuechanged = False Then
                pmdata.SaveGroupFolderMetaChanges(foldermetadata, dbmetadata.DefaultValue, dbmetadata.Category)
                RefreshGroupFolderMetaData()
                ' Reselects by the name kept from an earlier rename. Because
                ' SelectedMetaDataItemName is Nothing in this branch, the next line then clears
                ' LastSelectedMetaDataItemName.
                SelectedMetaDataItem =
                  (From pm In MetaDataList
                   Where CType(pm, GroupFolderMetaData).Key = LastSelectedMetaDataItemName).Select(Function(pm) pm).FirstOrDefault
                LastSelectedMetaDataItemName = SelectedMetaDataItemName
              Else
                pmdata.SaveGroupFolderMetaChanges(foldermetadata)
              End If
              SelectedMetaDataItemName = Nothing

            End Using
          Else
            ' If the pending name equals the current key, nothing is saved and the pending name
            ' stays set.
            If foldermetadata.Key <> SelectedMetaDataItemName Then
              foldermetadata.Key = SelectedMetaDataItemName
              pmdata.SaveGroupFolderMetaChanges(foldermetadata)
              RefreshGroupFolderMetaData()
              SelectedMetaDataItem =
                (From pm In MetaDataList
                 Where CType(pm, GroupFolderMetaData).Key = SelectedMetaDataItemName).Select(Function(pm) pm).FirstOrDefault
              LastSelectedMetaDataItemName = SelectedMetaDataItemName
              SelectedMetaDataItemName = Nothing
            End If

          End If
        End Using
      Catch ex As Exception
        Message.Show(ex)
      End Try
    End Sub

    ''' <summary>
    ''' A DataObjekt of Nothing leaves MetaDataList empty. Only the group's entries whose key is
    ''' configured as hidden for type "Group" are left out.
    ''' </summary>
    Private Sub RefreshGroupMetaData()
      Try
        Dim selectedgroup As Group = CType(DataObjekt, Group)
        MetaDataList.Clear()
        Using metastore = ApplicationInfo.GetInfo().ProjektManagementDataStore
          Dim hiddenmetadata As List(Of GroupMetaData)
          Dim allmetadata As List(Of GroupMetaData)
          Dim differencelist As IEnumerable(Of GroupMetaData)
          If selectedgroup IsNot Nothing Then
            ' Joins each entry's Key to a config Name, so entries without any config row are never
            ' treated as hidden.
            hiddenmetadata =
              (From g In metastore.GroupMetaData Join m In metastore.MetaDataConfig On g.Key Equals m.Name
               Where g.Group.GroupID = selectedgroup.GroupID And m.Typ = "Group" And m.Hide = True
               Select g).ToList
            allmetadata =
              (From gmd In metastore.GroupMetaData
               Where gmd.Group.GroupID = selectedgroup.GroupID
               Select gmd).ToList
            ' Both lists are loaded from the same context, so a hidden entry is the same object in
            ' both lists, and Except removes it.
            differencelist = allmetadata.Except(hiddenmetadata)
            For Each gmd1 As GroupMetaData In differencelist
              ' Each listed entry is wired to MetaPropertyChanged, so edits made through the list
              ' reach that handler.
              AddHandler gmd1.PropertyChanged, AddressOf MetaPropertyChanged
              MetaDataList.Add(gmd1)
            Next
          End If
        End Using
      Catch ex As Exception
        Message.Show(ex)
      End Try
    End Sub

    Private Sub AddGroupMetaData()
      Try
        Dim selectedgroup As Group = CType(DataObjekt, Group)
        Using meta = ApplicationInfo.GetInfo().ProjektManagementDataStore
          If Not String.IsNullOrEmpty(MetaDataKeyName) Then
            ' The group is loaded again from this context, so the new entry is attached and saved
            ' together with it. First throws if the group no longer exists, and the error is
            ' shown.
            Dim dbgroup As Group = (From g In meta.Group Where g.GroupID = selectedgroup.GroupID Select g).First
            Dim metadatavalue As String = GeMetaDataValue(ControlElement)
            If String.IsNullOrEmpty(MetaDataKeyName) Then Throw New WarningException("Der Schlüssel darf nicht leer sein!")
            Dim gmd As GroupMetaData = GroupMetaData.CreateGroupMetaData(Guid.NewGuid(), MetaDataKeyName, metadatavalue)
            gmd.Group = dbgroup
            gmd.Category = CategoryValue
            gmd.Description = Description
            ' The new ID is kept so the entry can be found again after the list is rebuilt.
            Dim metadataid As Guid = gmd.GroupMetaDataID
            meta.AddToGroupMetaData(gmd)
            meta.SaveChanges()
            RefreshGroupMetaData()
            SelectedMetaDataItem =
              (From pm In MetaDataList
               Where CType(pm, GroupMetaData).GroupMetaDataID = metadataid).Select(Function(pm) pm).FirstOrDefault
          Else
            ' An empty key is reported as a warning through the catch block.
            Throw New WarningException("Der Schlüssel darf nicht leer sein!")
          End If

        End Using

      Catch ex As Exception
        Message.Show(ex)
      End Try
    End Sub

    Private Sub EditGroupMetaData(editmetadata As Object)
      Try
        Using pmdata As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
          Dim selectedmetadata As GroupMetaData = CType(SelectedMetaDataItem, GroupMetaData)
          If Not String.IsNullOrEmpty(MetaDataKeyName) Then
            Dim metadatavalue As String = GeMetaDataValue(ControlElement)
            Dim newkeyname As String
            ' The new key is passed only when it differs from the current one; otherwise Nothing
            ' is passed.
            If selectedmetadata.Key <> MetaDataKeyName Then newkeyname = MetaDataKeyName Else newkeyname = Nothing
            pmdata.SaveGroupMetaChanges(selectedmetadata, newkeyname, metadatavalue, CategoryValue, Description)
            RefreshGroupMetaData()
            ' Selects by the key as it is after the edit. If several entries share that key, the
            ' first is chosen.
            SelectedMetaDataItem =
              (From pm In MetaDataList
               Where CType(pm, GroupMetaData).Key = MetaDataKeyName).Select(Function(pm) pm).FirstOrDefault
          Else
            Throw New WarningException("Der Schlüssel darf nicht leer sein!")
          End If
        End Using
      Catch ex As Exception
        Message.Show(ex)
      End Try
    End Sub

#End Region

  End Class
End Namespace
