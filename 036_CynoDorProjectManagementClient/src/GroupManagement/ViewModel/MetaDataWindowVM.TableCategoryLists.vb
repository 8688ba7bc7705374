' Lists the metadata categories a table can still receive: it finds the configurations already
' attached to the current table, gathers configurations of the requested type whose category
' applies globally, to the group application or to this table, removes the attached ones and
' passes the rest to CategoryList.
Imports CynoDor.Project.ManagementData

Imports CynoDor.SharedUI
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.AutoComplete.Providers

Namespace GroupManagement.ViewModel
    Partial Public Class MetaDataWindowVM
        Inherits ViewModelBase
        Implements IAutoCompleteDataProvider

        Public Property Type As MetaDataTable
        Private Function TableCategorylist(pm As CynoDor_ProjektManagementDataStore, typ As String) As List(Of MetadataCategoryMember)
            ' CType throws when DataObjekt holds no Table.
            Dim bgi = CType(DataObjekt, Table)
            Dim metadataUsedForTable = (From g In pm.TableMetaData Join m In pm.MetaDataConfig On g.Key Equals m.Name
                                            Where g.Table.TableID = bgi.TableID AndAlso m.Typ = "Table" AndAlso m.Hide = False
                                            Select m).ToList
            ' Distinct removes repeated members from CategoryList's result.
            Return GroupTableCategoryList(pm, metadataUsedForTable, typ).Distinct.ToList
        End Function
        Private Function GroupTableCategoryList(pm As CynoDor_ProjektManagementDataStore, metadataUsedForTable As List(Of MetaDataConfig), typ As String) As List(Of MetadataCategoryMember)
            ' Categories without "|" apply everywhere; piped ones qualify when contained in
            ' GroupApplicationName without ":", or when equal to TableName with ":".
            Dim l1 As List(Of MetaDataConfig) = (From gmd In pm.MetaDataConfig Where gmd.Typ = typ And Not gmd.Category.Contains("|") Order By gmd.Category Select gmd).ToList
            Dim l2 As List(Of MetaDataConfig) = (From gmd In pm.MetaDataConfig Where gmd.Typ = typ And gmd.Category.Contains("|") And Me.GroupApplicationName.Contains(gmd.Category) And Not gmd.Category.Contains(":") Order By gmd.Category Select gmd).ToList
            Dim l3 As List(Of MetaDataConfig) = (From gmd In pm.MetaDataConfig Where gmd.Typ = typ And gmd.Category.Contains("|") And gmd.Category = Me.TableName And gmd.Category.Contains(":") Order By gmd.Category Select gmd).ToList
            Dim l As IEnumerable(Of MetaDataConfig) = l1.Union(l2).Union(l3)
            ' Except drops configurations already attached, so they are not offered again.
            Dim l4 As IEnumerable(Of MetaDataConfig) = l.Except(metadataUsedForTable)

            Return CategoryList(l4, typ)
        End Function
    End Class
End Namespace
