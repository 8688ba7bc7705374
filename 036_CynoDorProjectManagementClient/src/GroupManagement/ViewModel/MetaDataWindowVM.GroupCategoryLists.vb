' Builds the metadata category lists for a group folder or a group from the metadata keys the
' current data object already has. Both functions query the passed data store and cast DataObjekt,
' so it must already be a GroupFolder or a Group respectively, or CType throws.
Imports System.ComponentModel
Imports CynoDor.Project.Management.Shared.ViewModel
Imports CynoDor.SharedUI.Interfaces
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.ViewModel.Commands
Imports System.Windows
Imports System.Windows.Input
Imports CynoDor.Contracts
Imports CynoDor.Project.ManagementData
Imports System.Data.Entity
Imports CynoDor.Gis.Client
Imports CynoDor.Gis.Contracts
Imports CynoDor.Gis.Contracts.Services
Imports CynoDor.Gis.Shared
Imports CynoDor.SharedUI
Imports CynoDor.SharedUI.AutoComplete.Providers
Imports System.Collections.Generic
Imports System.Linq
Imports CynoDor.Project.Management.Client.GroupManagement.ViewModel
Imports Microsoft.VisualBasic.CompilerServices
Imports CynoDor.Project.Management.Client.ProjectManagement
Imports CynoDor.Project.Management.Client.ProjectManagement.ValueObjects
Imports CynoDor.UpdateBase.Lib


Namespace GroupManagement.ViewModel
Partial Public Class MetaDataWindowVM
    Inherits ViewModelBase
    Implements IAutoCompleteDataProvider


#Region "Group"
    Private Function GroupFolderCategorylist(ByVal pm As CynoDor_ProjektManagementDataStore, ByVal typ As String) As List(Of MetadataCategoryMember)
        Dim folder = CType(DataObjekt, GroupFolder)

        ' Selects the visible GroupFolder configs whose name matches a key already stored on this
        ' folder; the join gives one row per matching key, so duplicates can occur.
        Dim listWOhide As List(Of MetaDataConfig) = (From g In pm.GroupFolderMetaData
                                                     Join m In pm.MetaDataConfig On g.Key Equals m.Name
                                                     Where g.GroupFolder.GroupFolderID = folder.GroupFolderID AndAlso m.Typ = "GroupFolder" AndAlso m.Hide = False
                                                     Select m).ToList
        Dim listAll As List(Of MetaDataConfig) = (From gmd In pm.MetaDataConfig Where gmd.Typ = "GroupFolder" Order By gmd.Category Select gmd).ToList
        ' Except keeps the Category order of listAll and drops duplicates, leaving the configs
        ' this folder does not use visibly; hidden configs stay in the result even when the folder
        ' uses them.
        Dim liste2 As IEnumerable(Of MetaDataConfig) = listAll.Except(listWOhide)

        Return CategoryList(liste2, typ)
    End Function

    Private Function GroupCategorylist(ByVal pm As CynoDor_ProjektManagementDataStore, ByVal typ As String) As List(Of MetadataCategoryMember)
        Dim proj = CType(DataObjekt, Group)
        ' Same query as for folders, but over the group's own keys and Group-typed configs; unlike
        ' the folder variant, this used list is passed on with the store instead of being
        ' subtracted here.
        Dim listWOhide As List(Of MetaDataConfig) = (From g In pm.GroupMetaData
                                                     Join m In pm.MetaDataConfig On g.Key Equals m.Name
                                                     Where g.Group.GroupID = proj.GroupID AndAlso m.Typ = "Group" AndAlso m.Hide = False
                                                     Select m).ToList
        Return GroupTableCategoryList(pm, listWOhide, typ)
    End Function

#End Region


End Class
End Namespace
