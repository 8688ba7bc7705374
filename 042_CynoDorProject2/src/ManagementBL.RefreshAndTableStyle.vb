' Reloads the manager's groups from the project management data store, keeps the config-table
' layer in step, and applies table styles read from XML. Each public entry point opens or receives
' a ProjektManagementDataStoreBL and re-fetches groups by ID. The resulting list goes to
' ConfigTablesBL.Groups before config tables are rebuilt. Style XML comes as a file path or as
' markup, and its Table elements are matched to tables by display name. Two helpers strip Table or
' Group entries from a GroupCollection's MetaData XML for a given collection action.
Imports System.Xml.Linq

Imports System.IO
Imports System.ServiceModel
Imports CynoDor.Contracts
Imports CynoDor.Gis
Imports CynoDor.Gis.GisGroup.IGisList
Imports CynoDor.Gis.GisItemsControl.IGisItems
Imports CynoDor.Gis.GisMapManagement.GisMapping
Imports CynoDor.Gis.GisMapManagement.GisViewTab
Imports CynoDor.Gis.LayerManagement
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.ManagementData.ProjectCreation
Imports CynoDor.Project2.ConfigTables

Partial Public Class ManagementBL

#Region "General"

    ''' <summary>
    ''' Groups is set first and then replaced by the reloaded list. Config tables and the static
    ''' label are added after that reload, while the store is still open.
    ''' </summary>
    Public Sub RefreshGroups(ByVal grps As List(Of Group))
        Groups = grps
        Using pm = Info.ProjektManagementDataStoreBL
            RefreshGroups(grps, pm)
            ConfigTablesBL.AddMapInfoConfigTables()
            AddGmStaticLabel()
        End Using
    End Sub

    Private Sub RefreshGroups(ByVal grps As IEnumerable(Of Group), ByVal bl As ProjektManagementDataStoreBL)
        Dim l = New List(Of Group)
        If grps IsNot Nothing Then
            For Each g In grps
                ' Groups the store no longer returns are dropped, so the result can be shorter
                ' than grps. A Nothing grps yields an empty list.
                Dim u = bl.GetGroup(g.GroupID)
                If u.IsNotNull Then l.Add(u)
            Next
        End If
        Groups = l
        ConfigTablesBL.Groups = Groups
    End Sub

    Private Sub RefreshGroups(ByVal bl As ProjektManagementDataStoreBL)
        ' An empty or missing Groups is left unchanged. Otherwise each reloaded group's tables are
        ' lazy-loaded before it is kept.
        If Not Groups Is Nothing AndAlso Groups.Count > 0 Then
            Dim l = New List(Of Group)
            For Each g In Groups
                Dim u = bl.GetGroup(g.GroupID)
                If u.IsNotNull Then
                    u.Table.LazyLoad()
                    l.Add(u)
                End If
            Next
            Groups = l
            ConfigTablesBL.Groups = Groups
        End If
    End Sub

    Public Sub RefreshMacros(ByVal grps As List(Of Group))
        Groups = grps
        Using pm = Info.ProjektManagementDataStoreBL
            ' Each config data set is refreshed just before its table is added, after the groups
            ' are reloaded.
            RefreshGroups(grps, pm)
            ConfigTablesBL.RefreshMacroMultiEditorData()
            ConfigTablesBL.AddConfigTable(ConfigTablesBL.GmMultiEditor)

            ConfigTablesBL.RefreshTableRelationShipData()
            ConfigTablesBL.AddConfigTable(ConfigTablesBL.GmLink)

            ConfigTablesBL.RefreshGmMetaColumnData()
            ConfigTablesBL.AddConfigTable(ConfigTablesBL.GmMetaColumn)
        End Using
    End Sub

    ''' <summary>
    ''' The argument is taken as a file path when such a file exists, and otherwise as XML text.
    ''' Null or empty gives Nothing. If loading the file throws, its text is read and parsed
    ''' instead. Invalid XML text throws to the caller.
    ''' </summary>
    Private Function GetTableStyleDocument(ByVal argument As String) As XDocument
        If Not String.IsNullOrEmpty(argument) Then
            Dim doc As XDocument
            If File.Exists(argument) Then
                Try
                    doc = XDocument.Load(argument)
                Catch ex As Exception
                    doc = XDocument.Parse(File.ReadAllText(argument))
                End Try
            Else
                doc = XDocument.Parse(argument)
            End If
            Return doc
        End If
        Return Nothing
    End Function

    Public Sub SaveDefaultTableStyle(ByVal argument As String)
        If Groups.IsNull OrElse Groups.Count = 0 Then Exit Sub
        Dim doc = GetTableStyleDocument(argument)

        Using bl = Info.ProjektManagementDataStoreBL
            RefreshGroups(Groups, bl)
            ' Without a style document, the MapInfo config tables are saved instead of styles.
            If doc Is Nothing Then
                ConfigTablesBL.SaveMapInfoConfigTables(bl)
            Else

                ' Only groups the current user owns are restyled. The matching Table element's
                ' text becomes Style and its Sort attribute becomes Order, e.g. Sort="3" gives
                ' Order 3. Tables without a match keep their values.
                For Each g In Groups.Where(Function(grp) grp.GetGroupUserState(AppInfo.User) = GroupUserState.Owner)
                    g.Table.LazyLoad()
                    For Each t In g.Table
                        Dim style = GetTableStyle(doc, t.DisplayName)
                        If style Is Nothing Then Continue For
                        t.Style = style.Value
                        t.Order = CInt(style.@Sort)
                    Next
                Next
                ' One SaveChanges call covers all edits made on the groups reloaded through bl
                ' above.
                bl.SaveChanges()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Uses the caller's store without reloading groups and calls no SaveChanges. Styles are merged
    ''' for the current user on every table in Groups, not only tables in owned groups.
    ''' </summary>
    Public Sub SaveTableStyle(ByVal argument As String, bl As ProjektManagementDataStoreBL)
        Dim doc = GetTableStyleDocument(argument)
        If doc IsNot Nothing Then
            For Each t In Groups.GetTables
                Dim style = GetTableStyle(doc, t.DisplayName)
                If style IsNot Nothing Then
                    bl.MergeTableStyle(t, AppInfo.User, style)
                End If
            Next
        End If
    End Sub

    Private Function GetTableStyle(ByVal doc As XDocument, ByVal tableName As String) As XElement
        ' Searches all descendant Table elements at any depth and returns the first whose
        ' TableDisplayName equals tableName, or Nothing.
        Return (From t In doc...<Table> Where t.@TableDisplayName = tableName Select t).FirstOrDefault
    End Function

    Private Sub DeleteGroupCollectionMetaDataTable(collection As GroupCollection, action As String)
        Try
            If collection.IsNull Then Exit Sub
            Dim meta = collection.MetaData
            If meta.IsEmpty Then Exit Sub

            Dim metaDoc = XElement.Parse(meta)

            ' Selects Table entries whose ExcludeCollectionAction is neither action nor "update".
            ' Entries marked with either value stay. ToList lets entries be removed inside the
            ' loop.
            For Each i In (From t In metaDoc...<Table> Where Not (t.@ExcludeCollectionAction = action OrElse t.@ExcludeCollectionAction = "update") Select t).ToList
                Dim tableID = i.@TableID
                ' TableID is compared in lower case, and the first match is removed. A Table
                ' without TableID makes ToLower throw; the exception is logged and MetaData is
                ' left unchanged.
                Dim value = (From t As XElement In metaDoc...<Table> Where tableID.ToLower = t.@TableID.ToLower Select t).FirstOrDefault

                If value.IsNotNull Then value.Remove()
            Next
            ' Written back only when every step before it succeeded.
            collection.MetaData = metaDoc.ToString
        Catch ex As Exception
            Fehler.Protocol.Write(ex)
        End Try
    End Sub

    Private Sub DeleteGroupCollectionMetaDataGroup(collection As GroupCollection, action As String)
        Try
            If collection.IsNull Then Exit Sub
            Dim meta = collection.MetaData
            If meta.IsEmpty Then Exit Sub

            Dim metaDoc = XElement.Parse(meta)

            For Each i In (From gp In metaDoc...<Group> Select gp).ToList
                ' value lists this Group's child elements not excluded for action or "update".
                ' value.@GroupID then reads the GroupID attribute of the first of them.
                Dim value = (From u As XElement In i.Elements Where Not (u.@ExcludeCollectionAction = action OrElse u.@ExcludeCollectionAction = "update")).ToList

                If value.IsNotNull Then
                    Dim groupID = value.@GroupID
                    ' The first Group element carrying that GroupID is removed from the document.
                    Dim groupElement = (From gp As XElement In metaDoc...<Group> Where gp.@GroupID = groupID Select gp).FirstOrDefault
                    If groupElement.IsNotNull Then groupElement.Remove()
                End If
            Next

            collection.MetaData = metaDoc.ToString
        Catch ex As Exception
            Fehler.Protocol.Write(ex)
        End Try
    End Sub

#End Region

End Class
