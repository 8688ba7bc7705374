' Edits and category lookups for the metadata window view model. Each method opens its own data
' store or business-layer object in a Using block and reads shared view-model state such as Type,
' SelectedMetaDataItem, SelectedMetaDataItemName, Description, TableGroup, TableName and
' GroupApplicationName. Saving a user metadata item either applies values from the matching
' visible MetaDataConfig row or renames the item, then reloads the list and reselects it. The
' category and member builders turn MetaDataConfig rows for the current Type into lists. On an
' exception, each method shows it through Message.Show instead of rethrowing.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.BL
Imports CynoDor.SharedUI.AutoComplete.Providers
Imports CynoDor.SharedUI.ViewModel

Namespace GroupManagement.ViewModel
    Partial Public Class MetaDataWindowVM
        Inherits ViewModelBase
        Implements IAutoCompleteDataProvider

        ''' <summary>
        ''' When valuechanged is False and a matching config row exists, the config's name, default
        ''' value and category are applied to the item. Otherwise the item is saved as it is, or its
        ''' key is renamed to SelectedMetaDataItemName.
        ''' </summary>
        Private Sub SaveUserMetaDataChanges(ByVal valuechanged As Boolean)
            Try

                Using projektmanagementdatastorebl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL

                    ' The table name and key are both lowercased so they can be compared with the
                    ' lowercased Typ and Name columns in the query below.
                    Dim _table As String = Type.ToString().ToLower()
                    Dim _usermetadata As UserMetaData = CType(SelectedMetaDataItem, UserMetaData)
                    Dim _key = _usermetadata.Key.ToLower()
                    Dim _SelectedMetaDataItemName = SelectedMetaDataItemName
                    ' A Nothing name means no rename is pending. A non-Nothing name that equals
                    ' the current key falls through both branches, so nothing is saved.
                    If _SelectedMetaDataItemName Is Nothing Then
                        Using _ds = ApplicationInfo.GetInfo().ProjektManagementDataStore
                            ' Only visible rows are considered, and the first match is taken if
                            ' several share the key.
                            Dim metadataconfig As MetaDataConfig = _ds.MetaDataConfig.Where(
                            Function(mdc) mdc.Typ.ToLower() = _table And
                                              mdc.Hide = False And
                                              mdc.Name.ToLower() = _key).OrderBy(Function(mdc) mdc.Name).Select(
                                              Function(mdc) mdc).FirstOrDefault()
                            ' Passing valuechanged = True skips the config values even when a row
                            ' matches, and saves the item unchanged.
                            If metadataconfig.IsNotNull AndAlso valuechanged = False Then
                                projektmanagementdatastorebl.SaveUserMetaChanges(_usermetadata,
                                                                             metadataconfig.Name,
                                                                             metadataconfig.DefaultValue,
                                                                             metadataconfig.Category,
                                                                             Me.Description)
                                RefreshUserMetaData()
                                ' The lookup matches by reference, so it finds the item only if
                                ' the refreshed MetaDataList still holds the same object.
                                Me.SelectedMetaDataItem = Me.MetaDataList.Where(Function(pm) pm Is _usermetadata).Select(Function(pm) pm).FirstOrDefault
                                LastSelectedMetaDataItemName = SelectedMetaDataItemName
                            Else
                                projektmanagementdatastorebl.SaveUserMetaChanges(_usermetadata)
                            End If
                            ' The pending name is cleared in both paths, so a later call does not
                            ' treat it as a rename.
                            SelectedMetaDataItemName = Nothing
                        End Using
                    ElseIf _usermetadata.Key <> _SelectedMetaDataItemName Then
                        ' The key and description are set on the selected object before it is
                        ' saved, so the object carries the new values even if the save throws.
                        _usermetadata.Key = _SelectedMetaDataItemName
                        _usermetadata.Description = Description
                        projektmanagementdatastorebl.SaveUserMetaChanges(_usermetadata)
                        RefreshUserMetaData()
                        Me.SelectedMetaDataItem = Me.MetaDataList.Where(Function(pm) pm Is _usermetadata).Select(Function(pm) pm).FirstOrDefault
                        LastSelectedMetaDataItemName = SelectedMetaDataItemName
                        SelectedMetaDataItemName = Nothing

                    End If
                End Using

            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' The call is delegated to the business layer, which is disposed as soon as the value is
        ''' returned.
        ''' </summary>
        Private Function GetDisplayCategory(ByVal displaycategory As String) As String
            Using projektmanagementdatastorebl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                Return projektmanagementdatastorebl.GetDisplayCategory(displaycategory)
            End Using


        End Function


        Private Function GetMetaDataCategories() As List(Of MetadataCategory)
            Try
                Using Ds = ApplicationInfo.GetInfo().ProjektManagementDataStore
                    Dim Typ As String = Type.ToString()
                    If Typ.IsNotEmpty Then
                        ' Here Typ is compared as stored, not lowercased as in the save path. Rows
                        ' with a Nothing category are excluded, and the list is reduced to
                        ' distinct category names.
                        Dim metadatacategories As List(Of String) = Ds.MetaDataConfig.Where(
                        Function(mdc) mdc.Typ = Typ And
                                                      mdc.Hide = False And
                                                      mdc.Category IsNot Nothing).OrderBy(
                                                      Function(mdc) mdc.Name).Select(
                                                      Function(mdc) mdc.Category).Distinct().ToList()
                        ' The group-table filter is used when the type is Group or when a
                        ' TableGroup is set; every other type uses the plain filter.
                        If Typ.IsEqual("Group", True) = False And
                           TableGroup.IsNull Then
                            Return GetCategories(metadatacategories)
                        Else
                            Return GetGrpTableCategories(metadatacategories)

                        End If
                    End If
                End Using
            Catch ex As Exception
                Message.Show(ex)
            End Try
            ' Reached when Type gives an empty string or an exception was shown, so callers get
            ' Nothing rather than an empty list.
            Return Nothing

        End Function

        ''' <summary>
        ''' Nothing, empty and "Allgemein" names are merged into one "Allgemein" entry. For example,
        ''' {"Kosten", Nothing, "Allgemein", "Zeit"} yields Allgemein, Kosten, Zeit.
        ''' </summary>
        Private Function GetCategories(catgrynames As IEnumerable(Of String)) As List(Of MetadataCategory)
            Dim cats As New List(Of MetadataCategory)

            Dim isallgemeinAdded As Boolean = False

            For Each catgryname In catgrynames
                If catgryname IsNot Nothing AndAlso catgryname.IsEqual("Allgemein", True) = False AndAlso Not String.IsNullOrEmpty(catgryname) Then
                    Dim cat As New MetadataCategory With {.Name = catgryname}
                    cats.Add(cat)
                ElseIf (catgryname Is Nothing OrElse (catgryname = "" OrElse catgryname.IsEqual("Allgemein", True))) AndAlso isallgemeinAdded = False Then
                    Dim cat As New MetadataCategory With {.Name = "Allgemein"}
                    cats.Add(cat)
                    isallgemeinAdded = True
                End If
            Next
            ' Sorting by Name puts the categories in alphabetical order no matter what order the
            ' input names had.
            Return cats.Distinct().OrderBy(Function(c) c.Name).ToList()


        End Function

        Private Function GetGrpTableCategories(catgrynames As IEnumerable(Of String)) As List(Of MetadataCategory)
            Dim cats As New List(Of MetadataCategory)

            Dim isallgemeinAdded As Boolean = False

            For Each catgryname In catgrynames
                ' Ordinary names that do not start with "Group|" are always kept, as in the plain
                ' filter.
                If catgryname IsNot Nothing AndAlso catgryname.IsEqual("Allgemein", True) = False AndAlso catgryname.StartsWithIC("Group|") = False AndAlso Not String.IsNullOrEmpty(catgryname) Then
                    Dim cat As New MetadataCategory With {.Name = catgryname}
                    cats.Add(cat)
                ElseIf catgryname Is Nothing = False AndAlso catgryname.IsEqual("Allgemein", True) = False AndAlso Not String.IsNullOrEmpty(catgryname) AndAlso
                       (GroupApplicationName.ContainsIC(catgryname) AndAlso catgryname.StartsWithIC("Group|")) Then
                    ' A "Group|" name is kept when GroupApplicationName contains it.
                    Dim cat As New MetadataCategory With {.Name = catgryname}
                    cats.Add(cat)
                ElseIf catgryname Is Nothing = False AndAlso catgryname.IsEqual("Allgemein", True) = False AndAlso Not String.IsNullOrEmpty(catgryname) AndAlso (catgryname.IsEqual(TableName, True) AndAlso catgryname.StartsWithIC("Group|")) Then
                    ' A "Group|" name is also kept when it equals TableName. Any other "Group|"
                    ' name is dropped.
                    Dim cat As New MetadataCategory With {.Name = catgryname}
                    cats.Add(cat)
                ElseIf (catgryname Is Nothing OrElse (catgryname = "" OrElse catgryname.IsEqual("Allgemein", True))) AndAlso isallgemeinAdded = False Then
                    Dim cat As New MetadataCategory With {.Name = "Allgemein"}
                    cats.Add(cat)
                    isallgemeinAdded = True
                End If
            Next
            Return cats.Distinct().OrderBy(Function(c) c.Name).ToList()


        End Function

        ''' <summary>
        ''' The member list is chosen by the current Type, with one builder per table kind.
        ''' </summary>
        Private Function GetMetadataCategoryMembers() As List(Of MetadataCategoryMember)
            Try
                Using Ds = ApplicationInfo.GetInfo().ProjektManagementDataStore
                    Select Case Type
                        Case MetaDataTable.Groupfolder
                            Return GroupFolderCategorylist(Ds, Type.ToString())
                        Case MetaDataTable.Group
                            Return GroupCategorylist(Ds, Type.ToString())
                        ' Filesystem has no body, and VB Select Case does not fall through into
                        ' the Table case, so this type returns Nothing.
                        Case MetaDataTable.Filesystem
                        Case MetaDataTable.Table
                            Return TableCategorylist(Ds, Type.ToString())
                        Case MetaDataTable.User
                            Return UserCategorylist(Ds, Type.ToString())
                    End Select
                End Using
            Catch ex As Exception
                Message.Show(ex)
            End Try
            ' Also returned for unlisted Type values and after a shown exception.
            Return Nothing
        End Function
    End Class
End Namespace
