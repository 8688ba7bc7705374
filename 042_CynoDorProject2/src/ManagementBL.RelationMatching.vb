' Works out which groups can serve as import targets and assigns group names to the relations
' about to be imported. Groups from the workbook that the current user may map, and whose name
' occurs only once, become targets. Everything else goes into a blocked dictionary with a message:
' groups without permission, duplicate names, and data-store groups not open in the workbook. If a
' map is given, tables that match a layer alias inside a group layer take that group layer as
' their group name.
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.ConflictManagement.DataTypes
Imports CynoDor.Project2.ConflictManagement.ViewModel
Imports CynoDor.Shared.Extensions

Partial Public Class ManagementBL

#Region "Prepare"
    ''' <summary>
    ''' Bereitet die Relationen für den Import vor.
    ''' </summary>
    ''' <param name="dsBL">Business-Layer der Datasource</param>
    ''' <param name="mtNoModifyGroup">Liste der Gruppennamen die nicht verwendet werden können (nicht existent oder kein Bearbeitungsrecht)</param>
    ''' <param name="mtGroup">Liste der Gruppennamen die verwendet werden können</param>
    ''' <param name="workbookgroup">Gruppennamen aus der Arbeitsmappe</param>
    ''' <param name="newRel">Relationen die angepasst werden müssen bzw. die importet werden können</param>
    Private Sub PrepareRelationMatching(ByRef dsBL As ProjektManagementDataStoreBL, ByRef mtNoModifyGroup As Dictionary(Of String, String),
                                        ByRef mtGroup As List(Of LinqGroupListItem), ByRef workbookgroup As List(Of Group),
                                        ByRef map As IGisApplication.IMapper, ByRef newRel As List(Of TableVM))
        ' Both ByRef outputs are replaced, so whatever the caller passed in is discarded.
        mtGroup = New List(Of LinqGroupListItem)
        mtNoModifyGroup = New Dictionary(Of String, String)
        ' Mögliche Mappenname durchlaufen
        Dim usr = dsBL.GetUser(Globals.AppInfo.User.UserID)
        For Each gro In workbookgroup
            ' Nur Gruppen mit Berchtigung
            If gro.GetGroupUserState(usr) = GroupUserState.isMappingEnabled Then
                ' Anzahl der gleichen Gruppennamen in der Mappe
                Dim abs = gro.Name.ToUpper
                ' The count ignores case, so "Water" and "WATER" each count 2 and neither becomes
                ' a target; the ContainsKey check is case-sensitive, so both spellings get a
                ' blocked entry.
                Dim count = workbookgroup.Where(Function(x) x.Name.ToUpper.Equals(abs)).Count
                If count = 1 Then
                    mtGroup.Add(New LinqGroupListItem With {.Name = gro.Name, .GroupFolderName = gro.GroupFolderName})
                Else
                    If Not mtNoModifyGroup.ContainsKey(gro.Name) Then _
                        mtNoModifyGroup.Add(gro.Name, $"Der Gruppenname {gro.Name.Highlight} ist mehrfach vorhanden und kann daher nicht als Zielgruppe verwendet werden. Bitte wenden Sie sich an Ihren Administrator!")
                End If
            Else
                ' Groups the user may not map are blocked regardless of duplicates.
                If Not mtNoModifyGroup.ContainsKey(gro.Name) Then _
                        mtNoModifyGroup.Add(gro.Name, "Diese Gruppe Name bereits. Sie haben aber kein Ändern-Recht.")
            End If
        Next

        Dim ds = (From npg In dsBL.GetGroups Select npg.Name).ToList
        ' Except compares case-sensitively and returns distinct names that are absent from the
        ' workbook, so the Add below cannot hit a key added in the loop.
        Dim notOpen = (From npg In ds).Except((From pg In workbookgroup Select pg.Name).ToList)
        For Each no In notOpen
            mtNoModifyGroup.Add(no, "Gruppe nicht geöffnet")
        Next

        ' Gruppen überprüfen
        If map.IsNotNull Then
            ' VB forbids ByRef parameters inside lambdas and query expressions, hence these local
            ' copies here and for the dictionary.
            Dim mapper = map
            ' Within a group layer
            Dim maplayer = map.GroupLayers.Names.Where(Function(grouplayerNames) Not grouplayerNames.IsNullOrEmpty).
                SelectMany(Function(nt) mapper.LayersWithinGroup(nt),
                           Function(grouplayersNameList, layer) New With {.groupLayer = grouplayersNameList, .layerName = layer.Alias})
            Dim noModifyGroup = mtNoModifyGroup
            ' Tables join on layer alias, so a table found in two group layers yields two rows.
            Dim newRel2 = (From nt In newRel
                           Join mlg In maplayer
                           On nt.Name Equals mlg.layerName
                           Where nt.Name.IsNotNullOrEmpty AndAlso Not noModifyGroup.ContainsKey(nt.Name)
                           Select New With {.tableinf = nt, .groupLayer = mlg.groupLayer}).OrderBy(Function(x) x.groupLayer)
            ' Groups arrive in sorted order, so a table in group layers "A" and "B" ends with
            ' GroupName "B".
            For Each group In (From g In newRel2 Group By g.groupLayer Into anzahl = Count(), items = Group)
                Dim groupLayer = group.groupLayer
                If Not mtNoModifyGroup.ContainsKey(groupLayer) Then
                    For Each item In newRel2.Where(Function(r) r.groupLayer = groupLayer) : item.tableinf.GroupName = group.groupLayer : Next
                    ' A group layer becomes a target only once, with an empty folder name.
                    If mtGroup.FirstOrDefault(Function(r) r.Name = groupLayer).IsNull Then mtGroup.Add(New LinqGroupListItem With {.Name = groupLayer, .GroupFolderName = ""})
                End If
            Next
        End If

    End Sub
#End Region
#Region "Gis"

#End Region

End Class
