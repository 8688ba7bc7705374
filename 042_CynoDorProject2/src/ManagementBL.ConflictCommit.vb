Option Explicit On

Imports System.Data.Entity
Imports System.Linq
Imports CynoDor.Project.ManagementData
Imports CynoDor.Gis
Imports CynoDor.Contracts.Gis
Imports CynoDor.Shared
Imports CynoDor.Project2.ConflictManagement.ViewModel
Imports CynoDor.Project2.ConflictManagement
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Shared.IO
Imports CynoDor.Shared.Error

Partial Public Class ManagementBL

#Region "ConflictManagement"

    ''' <summary>
    ''' Applies the choices from the conflict window to the store and the open map. An InfoException
    ''' for a locked group ends the run before SaveChanges is reached.
    ''' </summary>
    Private Sub CommitConflictManagement(ByRef groups As List(Of Group), w As ConflictManagementWindow, mtNoModifyGroup As Dictionary(Of String, String), manBl As ProjektManagementDataStoreBL, map As IGisApplication.IMapper)
        ' Holds the known groups by exact name; groups created during this run are added, so a
        ' second table for the same new group reuses it.
        Dim mapCollection As Dictionary(Of String, Group) = New Dictionary(Of String, Group)()
        ' Alle Gruppen hinzufügen
        If groups.IsNotNull Then
            mapCollection.AddRangeUnique(groups.Select(Function(gr) New KeyValuePair(Of String, Group)(gr.Name, gr)))
        End If

        CloseTableDataIgnore(w)

        Dim addGroups As New List(Of Group)

        ' With a map, tables present as layers are ordered by descending layer index and the
        ' others follow with WindowPos -1; ignored tables are left out either way.
        If w.TableDataAdd IsNot Nothing Then
            ' Tabellen, welche hinzugefügt werden müssen
            Dim sortedList As List(Of WindowSortTable)

            ' Sortieren der Tabellen, wenn eine MapWindow offen ist
            If map IsNot Nothing Then

                ' Verknüpfen mit der Datatable und entfernen, wenn die Tabelle in der Gruppierung ignoriert wurde
                Dim wSort As IEnumerable(Of WindowSortTable) = (From adtable In w.TableDataAdd.ToList()
                                                                Join maplayer In map.Layers.Names().ToList() On adtable.AliasName Equals maplayer
                                                                Where Not adtable.Ignore
                                                                Select New WindowSortTable With {.WindowPos = map.Layer(maplayer).Index, .Table = adtable}).Union((From adtable In w.TableDataAdd Where Not adtable.Ignore Select New WindowSortTable With {.WindowPos = -1, .Table = adtable}), New WindowSortTableComparer())

                ' Sortieren in der Reihenfolge der, wie die Layer in der MapInfo Tabelle stehen
                sortedList = (From f In wSort Order By f.WindowPos Descending).ToList()
            Else
                ' Tabellen, welche hinzugefügt werden müssen
                sortedList = (From adtable In w.TableDataAdd Where Not adtable.Ignore Select New WindowSortTable With {.WindowPos = -1, .Table = adtable}).ToList()
            End If

            ' Unterdrückte Tabellen löschen
            For Each adtable In w.TableDataAdd.Where(Function(t) t.Ignore)
                ' Ignored tables are closed and never registered below.
                Gis.GisData.Table(adtable.AliasName).Close()
            Next

            ' Sortierte Liste
            Dim sortList As New List(Of WindowSortTable)

            ' Neue Tabellen hinzufügen
            For Each wtable In sortedList

                Dim tablevm As TableVM = wtable.Table

                ' The permission lookup lower-cases the name but the group lookup does not, so
                ' mtNoModifyGroup keys must be lower-case; a Nothing group name would throw here.
                Dim groupName As String = tablevm.GroupName
                ' Check ob der Benutzer die Gruppe bearbeiten darf
                If Not mtNoModifyGroup.ContainsKey(groupName.ToLower()) Then
                    Dim tblAlias As String
                    Dim tabInsertPos As Integer

                    ' Prüfen, ob die Gruppe einen Gruppeneintrag hat -> Existierende Gruppe
                    Dim g As Group
                    If mapCollection.ContainsKey(groupName) Then
                        g = mapCollection(groupName)
                    Else
                        ' Neue Gruppe
                        Dim gpUser = manBl.GetUser(CynoDor.Project.Management.Shared.Globals.AppInfo.User.UserID)
                        ' A new group is owned by the current user with EditRead rights.
                        g = manBl.AddGroup(groupName, gpUser, GroupUserState.EditRead)
                        ' Zu allen Gruppen als Key hinzufügen, um später das Anlegen dieser Gruppe zu überspringen
                        mapCollection.Add(groupName, g)
                        If GroupCollection.IsNotNull Then
                            manBl.AddToGroupCollectionGroup(GroupCollection, g)
                        End If
                        ' Only groups created in this run are collected; they are appended to
                        ' Me.Groups and added to the map at the end.
                        addGroups.Add(g)

                        ' GroupFolder - testen ob GrupFolders verwendet werden sollen
                        If CynoDor.Project.Management.Shared.Globals.AppInfo.UseGroupFolders Then
                            Dim grfolbl As New GroupAndFolderBL(manBl.DataStore)
                            Dim usergroupname As String = gpUser.Name

                            Dim grfol As GroupFolder
                            ' The folder is named after the user and is reused if it already
                            ' exists.
                            If grfolbl.GroupFolderExists(usergroupname) Then
                                grfol = grfolbl.GetGroupFolder(usergroupname)
                            Else
                                grfol = grfolbl.AddGroupFolder(Nothing, gpUser.Name, Nothing, True)
                            End If
                            For Each nGroup In addGroups
                                grfol.Groups.Add(nGroup)
                            Next
                        End If
                    End If


                    Dim tblName As String = tablevm.Name
                    tblAlias = tablevm.AliasName

                    ' Neue Tabelle
                    tabInsertPos = 0
                    Dim isMapped As Boolean = False

                    ' Non-mappable tables keep position 0, mappable ones start at 1.
                    If Gis.GisData.Table(tblName).Mappable Then
                        tabInsertPos = 1
                        ' isMapped is true only when the open map already shows this alias; only
                        ' then is its style copied.
                        If map IsNot Nothing AndAlso map.Layers.Names().Contains(tblAlias) Then
                            isMapped = True
                            ' Tabelle vorhanden
                            If g IsNot Nothing Then
                                Dim tables = manBl.GetTables(g)
                                ' Außer beim Anlegen der 1. Tabelle in einer Gruppe Einfügeposition ermitteln
                                If tables Is Nothing OrElse tables.Count = 0 Then
                                    tabInsertPos = 1
                                Else
                                    Dim maptables As List(Of IGisApplication.IMapper.ILayer) = map.GroupLayer(g.DisplayName).Layers.ToList()
                                    Dim dbtables As List(Of Table) = tables.ToList()
                                    ' Position des zuzuordnenden Layers in der Karte ermitteln
                                    Dim layerIndex As Integer = map.Layer(tblAlias).Index
                                    If maptables.Count = 0 Then
                                        tabInsertPos = 1
                                    Else
                                        ' Pairs the group's project tables with its map layers by
                                        ' display name; diff is the distance in layer index, e.g.
                                        ' layer 5 against neighbours at 3 and 8 gives -2 and 3.
                                        Dim eLayers = From tp In dbtables
                                                      Join tm In maptables On tp.DisplayName Equals tm.Alias
                                                      Select mapinfoTable = tm, projectTable = tp, diff = tm.Index - layerIndex
                                        If eLayers.Count > 0 Then
                                            Dim lowestMatchingDiff As Integer = eLayers.Select(Function(mo) Math.Abs(mo.diff)).Min()

                                            Dim onlayer = (From m In eLayers Where Math.Abs(m.diff) = lowestMatchingDiff).ToList().First()
                                            ' The new table takes over the neighbour's Order and
                                            ' the rows from there on are shifted.
                                            tabInsertPos = onlayer.projectTable.Order
                                            ' IndexOf is 0-based, so one is added to get the map
                                            ' position.
                                            Dim l_nInsertPosDelta As Integer = maptables.IndexOf(onlayer.mapinfoTable) + 1
                                            ' With a positive diff the layer is moved at once;
                                            ' otherwise it is queued with Order one past the
                                            ' neighbour and moved after the loop.
                                            If onlayer.diff > 0 Then
                                                ' Der Layer muss nach dem eins dahinter positioniert werden
                                                l_nInsertPosDelta += 1
                                                ' Wenn noch andere gleiche Layer da sind, versuchen die Doppelten einzureihen
                                                Dim sameLayerCount As Integer = (From i In maptables Where i.Alias = tblAlias).Count()
                                                ' Moves the layer only if the group layer does not
                                                ' hold this alias yet.
                                                If sameLayerCount = 0 Then
                                                    ' Layer, die schon durch gleiche umgruppierte Layer eingereiht wurden, nicht noch einmal einreihen
                                                    MapInfoGis.MiDo("Set map Window " & map.Id & " Order Layers " & tblAlias & " DestGroupLayer " & Gis.GisApplication.HandleQuotes(g.DisplayName) & " Position " & l_nInsertPosDelta.ToString(), True)
                                                End If
                                            Else
                                                tabInsertPos += 1
                                                wtable.Order = tabInsertPos
                                                wtable.Group = g
                                                sortList.Add(wtable)
                                            End If
                                        End If
                                    End If

                                    ' Order um eins erhöhen
                                    Dim shiftTables As IQueryable(Of Table) = From t In manBl.GetTables(g) Where t.Order >= tabInsertPos
                                    ' Frees the slot before the table is created: with
                                    ' tabInsertPos 3, orders 1,2,3,4 become 1,2,4,5.
                                    For Each tab As Table In shiftTables
                                        tab.Order += 1
                                    Next
                                End If
                            End If
                        End If
                    End If


                    Dim insTable As Table = manBl.CreateTable(tblAlias, g, tabInsertPos)
                    Dim filePath As String = Gis.GisData.Table(tblAlias).FilePath
                    insTable.FilePath = manBl.GetRootFilePath(filePath)
                    insTable.AliasInternal = tblAlias

                    ' FileName is set only when a root path was found for the file.
                    If insTable.FilePath IsNot Nothing Then
                        ' Relative Dateipfad
                        Dim localRelFilePath As String = manBl.GetRelativePath(filePath)
                        insTable.FileName = localRelFilePath
                    End If

                    If isMapped = True Then
                        insTable.Style = map.Layer(tblAlias).Style
                    End If
                    manBl.AddTable(insTable)
                Else
                    ' Stops at the first group the user may not change.
                    Throw New InfoException("Sie haben keine Berechtigung die Gruppe [" + groupName + "] zu verändern.")
                End If
            Next

            ' Nach der Reihenfolge umsortieren
            sortList = (From f In sortList Order By f.WindowPos).ToList()

            ' Hinzufügen dieser Einfügepositionen setzen
            For Each order In sortList
                ' Versuch, die Reihenfolge zu setzen
                Dim groupTables As List(Of Table) = manBl.GetTables(order.Group).ToList()
                ' sortList is filled only on the mapped path, so map is set here. Layers are
                ' placed in ascending WindowPos at the end of their group.
                MapInfoGis.MiDo("Set map Window " & map.Id & " Order Layers " & order.Table.AliasName & " DestGroupLayer " & Gis.GisApplication.HandleQuotes(order.Table.GroupName) & " Position " & (groupTables.Count + 1), True)
            Next
        End If

        ' Löschen der Tabellen. Die Tabelle wird nur als gelöscht markiert, somit sind die Daten in der Datenbank noch vorhanden, werden aber auf dem
        ' Client gelöscht. Dies ist dann der Fall, wenn die gelöschten Tabellen immer noch in der ConfigDB vorhanden sind.
        If w.TableDataRemove IsNot Nothing Then
            For Each removeTable In w.TableDataRemove.Where(Function(tdr) Not tdr.Ignore)
                If Not removeTable.Ignore Then
                    manBl.DeleteTable(removeTable.TableId, False)
                End If
            Next
        End If

        ' One save for the new groups, tables, order shifts and deletions; it runs before the new
        ' groups are read again by GroupID.
        manBl.SaveChanges()

        ' Gruppen addieren
        If Me.Groups Is Nothing Then
            ' Without loaded groups the new ones become the group list and the config tables and
            ' label are set up once.
            Me.Groups = addGroups
            RefreshGroups(addGroups, manBl)
            ConfigTablesBL.Groups = Me.Groups
            ConfigTablesBL.AddMapInfoConfigTables()
            AddGmStaticLabel()
        Else
            For Each g In addGroups
                Me.Groups.Add(manBl.GetGroup(g.GroupID))
            Next
        End If

        ' Prüfen, ob die Map offen ist und, ob die Layer angelegt werden dürfen
        Dim updateMap As Boolean = MapWindowExists()

        ' Alle neuen Gruppen einer Map zuordnen, falls die Gruppe nicht angelegt wurde
        For Each g In addGroups
            Dim err As List(Of String)
            Dim mapLayer As List(Of String)
            If updateMap = True Then
                mapLayer = Me.Gis.GisApplication.Map(map.Id).Layers.Names()
                err = New List(Of String)
                ' Layers already in the map under a table's display name are removed first in one
                ' command, e.g. "remove map layer A, B".
                For Each tbl In g.Table
                    If mapLayer.Contains(tbl.DisplayName) Then
                        err.Add(tbl.DisplayName)
                    End If
                Next

                If err.Count > 0 Then
                    Me.Gis.GisApplication.Execute(String.Format("remove map layer {0}", err.ToArray().Join(", ")), True)
                End If

            End If
            AddGroupToMap(g, Not updateMap, False, True)
        Next
    End Sub

    ''' <summary>
    ''' Einzelne neue Tabelle hinzufügen
    ''' </summary>
    ''' <param name="tbl">Neue Tabelle</param>
    ''' <remarks></remarks>
    Private Sub AddTableToMap(tbl As Table)
        Dim miExec As String = String.Format("Add Map Layer {0} DestGroupLayer {1}", tbl.DisplayName.Quote(), tbl.Group.DisplayName.Quote())
        Try
            Me.Gis.GisApplication.Execute(miExec, True)
        Catch ex As Exception
            ' Failures are logged with the command text and not rethrown.
            Globals.Info.Protocol.Write(New Exception(String.Format("MIError: {0}", miExec), ex))
        End Try
    End Sub

#End Region

End Class
