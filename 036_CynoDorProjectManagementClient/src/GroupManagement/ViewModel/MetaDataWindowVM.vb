' Maintains the metadata entries of the group folder held in DataObjekt. The refresh routine
' rebuilds MetaDataList from the data store. The add and edit routines write one change, refresh,
' and then reselect the touched entry by its ID. Each routine opens and disposes its own data
' store context. Any exception, including the WarningException for an empty key, is caught and
' shown through Fehler.Message.Show instead of propagating.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CynoDor.Contracts
Imports CynoDor.Project.Management.Client.Administration
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Client.JobManagement
Imports CynoDor.Project.Management.Client.Resources
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Resources
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared.Error
Imports CynoDor.SharedUI.AutoComplete
Imports CynoDor.SharedUI.AutoComplete.Providers
Imports System
Imports System.Reflection.Emit
Imports CynoDor.Project.Management.Client.Extensions
Imports CynoDor.SharedUI.CustomControl
Imports CynoDor.SharedUI.ViewModel
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Core.Objects.DataClasses

Namespace GroupManagement.ViewModel


    Partial Public Class MetaDataWindowVM
        Inherits ViewModelBase
        Implements IAutoCompleteDataProvider

        Private Sub RefreshGroupFolderMetaData()
            Try
                ' CType throws InvalidCastException if DataObjekt holds another type; the Catch
                ' below then shows it.
                Dim bef = CType(DataObjekt, GroupFolder)
                ' The list is cleared before querying, so a Nothing folder or a failed query
                ' leaves it empty.
                MetaDataList.Clear()
                Using MDC = ApplicationInfo.GetInfo().ProjektManagementDataStore
                    If bef IsNot Nothing Then
                        ' Collects the entries whose key names a MetaDataConfig of type
                        ' "GroupFolder" that is not hidden.
                        Dim items = (From g In MDC.GroupFolderMetaData Join m In MDC.MetaDataConfig On g.Key Equals m.Name
                                     Where g.GroupFolder.GroupFolderID = bef.GroupFolderID And m.Typ = "GroupFolder" And m.Hide = False
                                     Select g).ToList
                        Dim items2 = (From gmd In MDC.GroupFolderMetaData Where gmd.GroupFolder.GroupFolderID = bef.GroupFolderID).ToList
                        ' Keeps only entries without such a visible config. Example: keys A
                        ' (visible config), B (no config) and C (hidden config) leave B and C in
                        ' the list. Both queries run in one context, so Except compares the same
                        ' entity instances.
                        Dim diff = items2.Except(items)
                        For Each md In diff
                            MetaDataList.Add(md)
                            ' Subscribes each listed entry so later property edits reach
                            ' MetaPropertyChanged.
                            AddHandler CType(md, StructuralObject).PropertyChanged, AddressOf MetaPropertyChanged
                        Next
                    End If
                End Using
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Private Sub AddGroupFolderMetaData()
            Try
                Dim bef = CType(DataObjekt, GroupFolder)
                Using MDC = ApplicationInfo.GetInfo().ProjektManagementDataStore
                    If Not String.IsNullOrEmpty(MetaDataKeyName) Then
                        ' First throws if the folder no longer exists in the store.
                        Dim folder = (From g In MDC.GroupFolder Where g.GroupFolderID = bef.GroupFolderID).First
                        Dim metaDataValue As String = GeMetaDataValue(ControlElement)
                        If String.IsNullOrEmpty(MetaDataKeyName) Then Throw New WarningException("Der Schlüssel darf nicht leer sein!")
                        Dim gmd = GroupFolderMetaData.CreateGroupFolderMetaData(Guid.NewGuid, MetaDataKeyName, metaDataValue)
                        gmd.GroupFolder = folder
                        gmd.Category = CategoryValue
                        gmd.Description = Description
                        ' The ID is fixed by the Guid given at creation and is kept so the entry
                        ' can be found again after the refresh.
                        Dim oldId = gmd.GroupFolderMetaDataID
                        MDC.AddToGroupFolderMetaData(gmd)
                        MDC.SaveChanges()
                        RefreshGroupFolderMetaData()
                        ' The entry is listed again only if its key has no visible "GroupFolder"
                        ' config, as in the refresh filter. Otherwise FirstOrDefault sets the
                        ' selection to Nothing.
                        SelectedMetaDataItem = (From pm In MetaDataList Where (TypeOf pm Is GroupFolderMetaData AndAlso CType(pm, GroupFolderMetaData).GroupFolderMetaDataID = oldId)).FirstOrDefault()
                    Else
                        Throw New WarningException("Der Schlüssel darf nicht leer sein!")
                    End If

                End Using
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        Private Sub EditGroupFolderMetaData(ByVal editmetadata As Object)
            Try
                Using MDC = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    Dim pm = CType(editmetadata, GroupFolderMetaData)
                    If Not String.IsNullOrEmpty(MetaDataKeyName) Then
                        Dim metaDataValue As String = GeMetaDataValue(ControlElement)
                        ' The new key is passed only when it differs from the stored key; an
                        ' unchanged key is passed as Nothing.
                        MDC.SaveGroupFolderMetaChanges(pm, If(pm.Key <> MetaDataKeyName, MetaDataKeyName, Nothing), metaDataValue, CategoryValue, Description)
                        RefreshGroupFolderMetaData()
                        ' The refresh replaced the list with instances from a new context, so the
                        ' edited entry is matched by ID rather than by reference.
                        SelectedMetaDataItem = (From gpm In MetaDataList Where (TypeOf gpm Is GroupFolderMetaData AndAlso CType(gpm, GroupFolderMetaData).GroupFolderMetaDataID = pm.GroupFolderMetaDataID) Select gpm).FirstOrDefault()
                    Else
                        Throw New WarningException("Der Schlüssel darf nicht leer sein!")
                    End If
                End Using
            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

    End Class
End Namespace
