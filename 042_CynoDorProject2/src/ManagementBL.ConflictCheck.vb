' Compares the tables configured in the management groups with the tables open in the GIS
' application and lets the user resolve the differences. CheckWorkBookTables takes as candidates
' the group tables that are closed in the GIS but flagged OpenInMi. When checkall is set,
' GetNewRel adds GIS tables that management does not know, and PrepareRelationMatching fills the
' unload and rights lists. All results go to a modal ConflictManagementWindow, whose DlgResult
' decides between cancelling, closing the ignored tables and committing the changes.
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.[Shared].Extensions
Imports CynoDor.Project.Management.[Shared]
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.ConflictManagement
Imports CynoDor.Project2.ConflictManagement.DataTypes
Imports CynoDor.Project2.ConflictManagement.ViewModel
Imports CynoDor.Contracts.Gis

Partial Public Class ManagementBL
#Region "Konfliktverarbeitung"

    ''' <summary>
    ''' Returns False only when the user cancels the dialog, and True when nothing differs, no group
    ''' is visible or the dialog was ignored or confirmed.
    ''' </summary>
    Private Function CheckWorkBookTables(dsbl As ProjektManagementDataStoreBL, checkall As Boolean) As Boolean
        Dim b_groups As List(Of Group)
        If Groups Is Nothing Then
            b_groups = New List(Of Group)
        Else
            ' Copies the Group references into a new list, so the queries below run over this list
            ' instead of Groups itself.
            b_groups = Groups.Select(Function(g)
                                         Return g
                                     End Function).ToList
        End If
        Dim gc = (From g As Group In b_groups Where g.GetGroupUserState(Project.Management.[Shared].Globals.AppInfo.User) = GroupUserState.Visible).Count
        ' Without checkall, a user who can see no group gets no check at all.
        If gc = 0 AndAlso Not checkall Then Return True

        For Each obj As Group In b_groups
            ' Each group's Table collection must be loaded before the flattening query below reads
            ' grup.Table.
            obj.Table.LazyLoad()
        Next

        'Pro Gruppe wird eine Liste der Tabellen erstellt
        Dim groupTableList = (From grup As Group In b_groups From tbl As Table In grup.Table Select cTable = tbl, cGroup = grup).ToList
        ' Deferred query that keeps pairs whose table is already open in the GIS or is not flagged
        ' OpenInMi.
        Dim ConflictingTables = From gtl In groupTableList Where CheckTableIsInConflictingState(gtl.cTable)

        'Tabellen die direkt in einem MapInfo Projekt konfigurierte Tabellen auftauchen und eine Medieneigenschaft haben, sind
        'in einem Konfliktzustand
        Dim MedienTablesNames = (From gtl In ConflictingTables Select gtl.cTable.DisplayName).ToList

        ' ermitteln welche Tabelle aus der gruppeTableliste im Arbeitsverzeichnis vorhanden sind
        Dim tabLst = (From tbl In groupTableList Select tbl.cTable.DisplayName.ToUpper)
        ' Except yields distinct upper-case names, so with A closed and flagged OpenInMi and B
        ' open, missingTables is {A}.
        Dim missingTables = tabLst.Except(From tName In MedienTablesNames Select tName.ToUpper)

        Dim gegenstand As New List(Of TableVM)
        Dim gsToUnload As New List(Of LinqGroupListItem)
        Dim GroupsSafeDeleted As New Dictionary(Of String, String)
        Gis.GisApplication.CurrentMapAlias = Nothing
        Dim amap = Gis.GisApplication.CurrentMap
        Dim lstToAdd As New List(Of TableVM)
        Dim lstKonfliktAdd As New List(Of TableVM)

        'In Gis nicht vorhandene Tabellen, die aber in Management vorhanden sind (= Hinzufügen oder Konflikt)
        Dim lstTempAdd = (From l In groupTableList
                          Select New LinqWorkbookList With {
                              .TableName = l.cTable.DisplayName,
                              .GroupName = l.cGroup.Name}
                ).ToList 'Voherige Liste


        ' Matches upper-case names, so a table listed in two groups produces two view models, both
        ' marked Remove.
        Dim ToAddTables = From gtl In groupTableList
                          Join clt As String In missingTables
                           On gtl.cTable.DisplayName.ToUpper Equals clt.ToUpper
                          Select New TableVM With {
                                .Status = TableVM.StatusEn.Remove,
                                .TableId = gtl.cTable.TableID,
                                .AliasName = gtl.cTable.DisplayName}
        If checkall Then
            ' GetNewRel puts conflicting GIS tables into lstKonfliktAdd and returns the addable
            ' ones, which PrepareRelationMatching then receives together with the lists it fills.
            gegenstand = GetNewRel(dsbl, lstTempAdd, lstKonfliktAdd)
            PrepareRelationMatching(dsbl, GroupsSafeDeleted, gsToUnload, b_groups, amap, gegenstand)
        End If

        ' This join compares names case-sensitively, unlike the upper-case join above, and
        ' attaches each candidate to its group name.
        For Each entry In
            (From tp In lstTempAdd
             Join delt In ToAddTables
             On tp.TableName Equals delt.AliasName
             Select New With {.groupName = tp.GroupName,
                              .tableVM = delt})

            ' A group listed in GroupsSafeDeleted sends its table to the conflict list with a
            ' missing-rights message instead of the add list.
            If GroupsSafeDeleted.ContainsKey(entry.groupName) Then
                entry.tableVM.Konflikt = "Hinzufügen/Entfernen nicht möglich: keine Verändern-Rechte"
                lstKonfliktAdd.Add(entry.tableVM)
            Else
                lstToAdd.Add(entry.tableVM)
            End If
        Next

        ' The dialog opens only if at least one of the three lists has an entry.
        If lstToAdd.Count + gegenstand.Count + lstKonfliktAdd.Count = 0 Then
            Return True
        End If

        'Tabellen, die auf der Karte offen sind und einen Konflikt aufweisen (ohne Relations)
        Dim w As New ConflictManagementWindow(gegenstand, lstToAdd, lstKonfliktAdd, gsToUnload, GroupsSafeDeleted)
        Globals.Info.SetWindowOwnerGis(w)
        w.ShowDialog()

        Select Case w.DlgResult
            Case DialogResultEnum.Cancel
                Return False
            Case DialogResultEnum.Ignore
                ' Ignore closes the tables the dialog reports in TableDataAdd and TableDataIgnore
                ' before returning True.
                If w.TableDataAdd IsNot Nothing Then
                    For Each c As TableVM In w.TableDataAdd
                        Gis.GisData.Table(c.AliasName).Close()
                    Next
                End If
                CloseTableDataIgnore(w)
                Return True
            Case Else
                CommitConflictManagement(Groups, w, GroupsSafeDeleted, dsbl, amap)
                Return True
        End Select
    End Function

    Public Function CheckTableIsInConflictingState(tbl As Table) As Boolean
        Dim mifTbl = Gis.GisData.ToMiDataGis.Table(tbl.DisplayName)
        ' A table open in the GIS counts as conflicting, as does one not flagged OpenInMi, so only
        ' a closed table flagged OpenInMi gives False.
        Return mifTbl.Open OrElse Not tbl.OpenInMi
    End Function

    Private Sub CloseTableDataIgnore(w As ConflictManagementWindow)
        If w.TableDataIgnore IsNot Nothing Then
            For Each c As TableVM In w.TableDataIgnore
                Gis.GisData.Table(c.AliasName).Close()
            Next
        End If
    End Sub

    Private Function GetNewRel(pm As ProjektManagementDataStoreBL, workbookTableList As List(Of LinqWorkbookList), ByRef konfliktRel As List(Of TableVM)) As List(Of TableVM)
        ' Temporary GIS tables are left out; the kept names keep their original case for the join
        ' further down.
        Dim lstMapInfoTables = (From l In Gis.GisApplication.Tables.GetList Where Not Gis.GisData.Table(l).Temporary).ToList
        Dim existingTables = From o In lstMapInfoTables Select o.ToUpper
        ' Leaves the GIS tables whose upper-case names appear in no workbook entry.
        Dim missingRel = existingTables.Except(From p In workbookTableList Select p.TableName.ToUpper)

        Dim tmp = (From e In missingRel Select e).ToList
        ' The fixed gm tables are removed by upper-case name, so they never become add or conflict
        ' candidates.
        tmp = tmp.Except({"gmMetaProject".ToUpper, "gmMetaUser".ToUpper, "gmStaticLabel".ToUpper, "gmMetaColumn".ToUpper, "gmMetaTable".ToUpper, "gmMetaGroup".ToUpper, "gmLink".ToUpper, "gmMultieditor".ToUpper, "gmGroupTable".ToUpper}).ToList

        ' When gmTempTable is open, any existing Temp_TempTabListe is closed before it is created
        ' again from gmTempTable.
        If Gis.GisData.Table("gmTempTable").Open Then
            Gis.GisData.Table("Temp_TempTabListe").Close()
            Dim gmTempTable = Gis.GisData.CreateTempTable("gmTempTable", "Temp_TempTabListe", Gis.GisData.RowId)
            Dim gmTempDataView = gmTempTable.GetDataTable((New String() {"TableName"}).ToList)
            gmTempTable.Close()

            ' Names listed in the TableName column of that temp table are removed from the
            ' candidates too.
            Dim gisMissing = (From o In tmp Select o.ToUpper).Except(From p In gmTempDataView Select p.Field(Of String)("TableName").ToUpper)
            tmp = (From gt In gisMissing Select gt).ToList
        End If


        Dim rList As New List(Of TableVM)
        ' Joins back to lstMapInfoTables to recover each name's original case and reads its file
        ' path.
        For Each r In (From tn In tmp
                       Join omt In lstMapInfoTables
                           On tn.ToUpper Equals omt.ToUpper
                       Select o = omt
                       Select New TableVM With {.Name = o, .Path = Gis.GisData.Table(o).FilePath}
            )
            Dim tableName As String = r.Name
            ' Tables without a file path are skipped and land in neither list.
            If r.Path.IsNotEmpty Then
                'Konflikt oder Hinzufügen herausfinden
                '' Alle Tabellen, die neu sind
                Dim count = (From x As Table In pm.GetTables Where x.DisplayName = tableName).Count
                r.Konflikt = ""
                If count > 0 Then
                    Dim existing = (From t In pm.GetTables Where t.DisplayName = tableName Select t).FirstOrDefault

                    ' GroupReference is loaded so that existing.Group can be read for the message.
                    existing.GroupReference.LazyLoad()
                    r.Konflikt = String.Format("Bereits in Gruppe {0} vorhanden", existing.Group.Name.Highlight)
                ElseIf String.IsNullOrEmpty(r.RelativPath) Then
                    r.Konflikt = "Pfad nicht zulässig"
                End If

                ' An empty Konflikt marks the table as addable and returns it; any message sends
                ' it to konfliktRel instead.
                If r.Konflikt = "" Then
                    r.Status = TableVM.StatusEn.Add
                    rList.Add(r)
                Else
                    r.Status = TableVM.StatusEn.Konflikt
                    konfliktRel.Add(r)
                End If
            End If

        Next
        Return rList
    End Function


#End Region

End Class
