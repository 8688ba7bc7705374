' Handles the data side of a card dialog: link-box and tree-box tables, saving, deleting and
' confirming records, special and command buttons, cleanup, and refreshing tables that were
' written. Edits live in KarteiDataSet; SaveData checks for changes, lets BeforeDataApplied
' handlers cancel, and writes each DataTable through SaveDataTable to its base table in DataGIS.
' Each table written is recorded with AddModifiedTableToRefresh, so a later RefreshModifiedTables
' call can refresh it and its table group. DataGisCommitted and ObjectHasChanged are shared flags
' set by saves and buttons and read by OkClicked and DataHasChanges. Most results reach the UI
' through raised events rather than return values.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Developer.Kanal
Imports CynoDor.Developer.Files
Imports CynoDor.Developer.GCF
Imports CynoDor.Developer.Files.Serialization
Imports CynoDor.Developer.SurveyApp
Imports CynoDor.Contracts.Developer.Serialization
Imports CynoDor.Contracts.Developer.SurveyApp
Imports CynoDor.Data
Imports CynoDor.Developer.GCF.GCFControls.StandardControls.UserControls
Imports CynoDor.Extensions
Imports CynoDor.Contracts.ProjectManagementData

Partial Public Class KarteiBL
    Implements CynoDor.Contracts.Developer.IKarteiBl

#Region "linkbox"

    'gibt DataTable zur aktuellen linkbox-seletion zurück
    Public Function GetLinkBoxDataTable(controlInfo As Project.ManagementData.Config.GcfControlInfo, ByRef keyColName As String) As DataTable

        ' Only LinkBox controls carry a LinkId. Other control types are rejected before any table
        ' is touched.
        If controlInfo.Typ <> "LinkBox" Then Throw New ArgumentException(String.Format(CynoDor.Resources.Resources.ERR_0038, "LinkBox"), "controlInfo")

        Dim linkId As Integer = controlInfo.GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.LinkId)

        ' The link chain is resolved from the dialog's own table. Its last step names the target
        ' table and key column, which are returned to the caller through keyColName.
        Dim linkInfos As ILink.LinkInfo() = Gcf.LinkBL.GetLinkInfos(linkId, DlgInfo.Tabelle)
        If IsNothing(linkInfos) Then Throw New ArgumentException(CynoDor.Resources.Resources.ERR_0039, "controlInfo")

        Dim lastIndex As Integer = UBound(linkInfos)
        Dim tableName As String = linkInfos(lastIndex).NachTab
        keyColName = linkInfos(lastIndex).NachTabKey

        Dim selName As String = GetSelectionNameControl(controlInfo)

        ' Creates a temporary selection of the target table under the control's selection name, so
        ' the DataTable can be edited apart from the base table.
        DataGIS.CreateTempTable(tableName, selName, DataGIS.RowID)

        Dim dt As DataTable = DataGIS.Table(selName).GetDataTable()

        ' Makes the key column number new rows itself. The default value is cleared first because
        ' ADO.NET does not allow AutoIncrement on a column that has a DefaultValue. The seed
        ' continues after the largest existing key. For example, keys 3, 17 and 41 give seed 42.
        ' An empty table makes Compute return DBNull, which gives seed 1. Marking the column
        ' ReadOnly stops the grid from overwriting the generated keys.
        If Not dt.Columns(keyColName).AutoIncrement Then
            dt.Columns(keyColName).DefaultValue = Nothing
            dt.Columns(keyColName).AutoIncrement = True
            Dim max = dt.Compute("max(" + keyColName + ")", Nothing)
            If IsDBNull(max) OrElse max Is Nothing Then
                dt.Columns(keyColName).AutoIncrementSeed = 1
            Else
                dt.Columns(keyColName).AutoIncrementSeed = CInt(max) + 1
            End If
            dt.Columns(keyColName).AutoIncrementStep = 1
            dt.Columns(keyColName).ReadOnly = True
        End If

        Return dt

    End Function

    'setzt DataTable von aktueller linkbox-selection auf entsprechende Tabelle
    Public Sub SetLinkBoxDataTable(controlInfo As Project.ManagementData.Config.GcfControlInfo, dtLinkBox As DataTable)

        ' The DataTable carries the selection name, so it is mapped back to its base table before
        ' saving.
        Dim table As String = SelectionNameManager.GetBaseTableName(dtLinkBox.TableName)
        DataGIS.Table(table).SaveDataTable(dtLinkBox)

        ' Every link box on this dialog is refreshed, not only the one that was edited, since
        ' several boxes can show rows of the saved table.
        Dim piLinkBoxes = Gcf.GetAllControlInfosByTyp(DlgInfo.ID, "LinkBox")
        If piLinkBoxes Is Nothing Then Exit Sub
        For Each piLinkBox As Project.ManagementData.Config.GcfControlInfo In piLinkBoxes
            RaiseEvent RefreshData(piLinkBox.Id)
        Next

    End Sub

    'gibt current Value aktuelle Selektion zurück
    'd.h. linkbox-wert im Detail Table)
    Public Function GetLinkBoxCurrentValue(controlInfo As Project.ManagementData.Config.GcfControlInfo) As Integer
        ' Val reads the leading number of the stored text. An empty or non-numeric value gives 0,
        ' and "12abc" gives 12.
        Return CInt(Val(GetCurrentValue(controlInfo.DbSpalte)))
    End Function

    'setzt linkbox-wert im HauptTable 
    Public Sub SetLinkBoxCurrentValue(controlInfo As Project.ManagementData.Config.GcfControlInfo, newValue As Integer, ByRef exceptionMsg As String)

        Dim intOldValue As Integer = GetLinkBoxCurrentValue(controlInfo)
        ' An unchanged value returns early, so no save, selection rebuild or refresh event
        ' happens.
        If intOldValue = newValue Then Exit Sub

        SetCurrentValue(controlInfo.DbSpalte, newValue.ToString(), exceptionMsg)

        Dim saveDataArgs As IKarteiBl.SaveDataEventArgs
        saveDataArgs.SenderFunction = IKarteiBl.SenderFunctionEnum.LinkBox
        ' Saves with unlock True. The args are passed ByRef, so a Cancel set during SaveData or by
        ' a BeforeDataApplied handler is visible on the next line.
        SaveData(True, saveDataArgs)

        If Not saveDataArgs.Cancel Then CreateSingleControlSelection(controlInfo)

        RaiseEvent RefreshData(controlInfo.Id)

    End Sub

    'gibt DataTable zur aktuellen linkbox-selection zurück
    Public Function GetLinkBoxValues(controlInfo As Project.ManagementData.Config.GcfControlInfo) As DataTable

        ' The control's selection is rebuilt first, so KarteiDataSet holds current rows under that
        ' name if it loads them. Otherwise GetSelectionValues supplies the table.
        CreateSingleControlSelection(controlInfo)
        Dim selName As String = GetSelectionNameControl(controlInfo)
        Dim result As DataTable = KarteiDataSet.Tables(selName)

        If result Is Nothing Then
            result = GetSelectionValues(controlInfo)
        End If

        Return result

    End Function

    Public Function GetTreeBoxDataTable(controlInfo As Project.ManagementData.Config.GcfControlInfo) As DataTable

        ' The base table comes from the control's Funktion entry. An empty entry raises a warning
        ' telling the user to add Table=<name> in the GCF.
        Dim baseTable As String = controlInfo.GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.TreeBoxBaseTable)

        If baseTable = "" Then _
             Throw New [Shared].Error.WarningException(
                                           $"In der Spalte Funktion muss eine Tabelle in der Form: {Environment.NewLine}Table=<Tabellenname> eingetragen sein.{Environment.NewLine}Bitte überprüfen Sie das Element {controlInfo.Typ.ToString()} mit der ID {controlInfo.Id} in der GCF.")

        Dim result As DataTable

        ' The table must already be open in DataGIS, and the configured tree column must exist in
        ' it. Either failure raises a WarningException naming the table.
        If DataGIS.Table(baseTable).Open Then
            result = DataGIS.Table(baseTable).GetDataTable()
            Dim col As String = controlInfo.GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.TreeBoxColumn)
            If result.Columns(col) Is Nothing Then _
                Throw New [Shared].Error.WarningException($"Die Spalte {col.ToUpper()} ist in der Tabelle {baseTable.ToUpper()} nicht vorhanden.")
        Else
            Throw New [Shared].Error.WarningException(String.Format(CynoDor.Resources.Resources.WRN_0030, baseTable.ToUpper(), Environment.NewLine))
        End If

        Return result

    End Function

#End Region

#Region "save / delete / ok "

    'Funktion zur Datensatzübernahme 
    Public Function DataHasChanges(ignoreDeleted As Boolean) As Boolean

        Dim result As Boolean

        ' When the main table's first row has no Current version, that row has been deleted. With
        ' ignoreDeleted set, this counts as no changes, and DataHasChanged is not raised.
        If ignoreDeleted Then
            Dim mainDt = Me.GetMainDatatable()
            If ObjectExtensions.IsNotNull(mainDt) AndAlso mainDt.Rows.Count > 0 AndAlso Not mainDt.Rows(0).HasVersion(DataRowVersion.Current) Then
                Return False
            End If
        End If

        result = DataTools.DataSetHasChanges(KarteiDataSet)
        ' A geometry change made through UpdatePufferObject counts as a change even when no
        ' DataTable row changed.
        If ObjectHasChanged Then result = ObjectHasChanged

        RaiseEvent DataHasChanged(result)

        Return result

    End Function

    Public Sub CommitMaintable()
        ' The graphic table's selection name is mapped to its base table, so the commit applies to
        ' the stored table and not to the selection.
        Dim sel = GetCurrentGraphikTableSelectionName
        sel = SelectionNameManager.GetBaseTableName(sel)
        DataGIS.Table(sel).Commit()
    End Sub

    'Datensatz in Datenbank speichern
    Public Sub SaveData(unlock As Boolean, ByRef e As IKarteiBl.SaveDataEventArgs)
        Dim hasChanges As Boolean = False
        Dim ex As Exception = Nothing
        ' Read-only dialogs take no application lock and save only pending multi-editor box
        ' changes.
        If Not IsReadOnly Then
            SetApplicationLock(True, AppLockSender.SaveData)
            Try
                hasChanges = DataHasChanges(ignoreDeleted:=False)
                e.DataHasChanges = hasChanges

                RaiseEvent BeforeDataApplied(e)

                ' Exit Try still runs the Finally block, so a cancelled save still releases the
                ' lock when the condition there allows it.
                If e.Cancel Then Exit Try

                If hasChanges Then
                    ' Set before writing, so OkClicked raises DialogOK after any save that found
                    ' changes.
                    DataGisCommitted = True

                    ' When DeleteLinkedData returns True, nothing else is saved. The inner
                    ' dialogs, the text labels and AfterDataApplied are skipped as well.
                    If DeleteLinkedData() Then Exit Try 'löschen von Daten aus verknüpften Tabellen

                    UpdateLinkedKeys() 'Aktualisieren des Verknüpfungskeys in verknüpften Tabellen

                    ' Every table in KarteiDataSet is offered to SaveDataTable, which skips tables
                    ' without changes.
                    For Each DT As DataTable In KarteiDataSet.Tables()
                        SaveDataTable(DT)
                    Next

                    UpdateFunctionsBL.ExecuteFunctions()
                End If

                RaiseEvent SaveInnerDialog(0)

                If hasChanges Then
                    ApplyTextLabel()

                    RaiseEvent AfterDataApplied()
                End If

            Catch ex1 As DBConcurrencyException
                ex = New Exception($"Diese Daten wurden zeitgleich von einem anderen Benutzer geändert.{Environment.NewLine}Ihre Änderungen können nicht übernommen werden!", ex1)
            Catch ex1 As Exception
                ex = ex1
            Finally
                ' AndAlso binds tighter than OrElse. The lock is released when unlock is
                ' requested, when an error occurred, or when there were no changes and AppLockBase
                ' is False. Example: unlock False, no error, changes saved leaves the lock held
                ' for the next record.
                If (unlock OrElse ex IsNot Nothing) OrElse Not hasChanges AndAlso Not AppLockBase Then 'keep Lock if save was caused by next or previous Button
                    If ex Is Nothing Then
                        SetApplicationLock(False, AppLockSender.SaveData)
                    Else
                        SetApplicationLock(False, AppLockSender.SaveData, ex)
                    End If
                End If
            End Try
        Else
            If MultiEditorBoxHasChanges() Then MultiEditorBoxSaveChanges()
        End If
    End Sub

    Public Function MultiEditorBoxHasChanges() As Boolean

        Return MultiEditorBoxBL IsNot Nothing AndAlso MultiEditorBoxBL.DataSetHasChanges()

    End Function

    Public Sub MultiEditorBoxSaveChanges()

        MultiEditorBoxBL.SaveInnerDialog(0)

    End Sub

    'Datensatz in Datenbank speichern
    Private Sub SaveDataTable(dt As DataTable)
        ' Unchanged tables are skipped, so they are neither archived nor added to the refresh
        ' list.
        If Not DataTools.DataTableHasChanges(dt) Then Exit Sub

        ' History is archived before saving, while the rows still carry their changes and original
        ' values.
        If HasHistory Then HistoryBL.ArchiveChangesByDataTable(dt)

        ' Auto style applies only to the table of the current selection, which holds the dialog's
        ' main record.
        If dt.TableName = GetSelectionNameCurrent() Then
            If Not ObjektgestaltungBL Is Nothing Then _
                ObjektgestaltungBL.SetAutoStyle(DlgInfo.AutoStyleSpalte, dt.TableName, DlgInfo.Tabelle, dt)
        End If

        Dim table As String = SelectionNameManager.GetBaseTableName(dt.TableName)
        DataGIS.Table(table).SaveDataTable(dt)

        ' The base table name is recorded, both here and in the parent's manager, for
        ' RefreshModifiedTables.
        AddModifiedTableToRefresh(table)

    End Sub

    'data null records kopieren
    Public Sub ApplyData() Implements IKarteiBl.ApplyData
        ' Marked as coming from the form's save button. SaveOuterDialog is raised after the fetch,
        ' whatever the outcome.
        Dim saveDataArgs As IKarteiBl.SaveDataEventArgs
        saveDataArgs.SenderFunction = IKarteiBl.SenderFunctionEnum.FrmSaveButton
        ApplyData(saveDataArgs)

        RaiseEvent SaveOuterDialog()
    End Sub

    Public Sub ApplyData(ByRef e As IKarteiBl.SaveDataEventArgs)
        ' Fetches the record at the current DataPosition again, passing the save args through.
        FetchRecord(DataPosition, e)
    End Sub

    Public Sub DeleteData(ByRef cancel As Boolean, closeDialog As Boolean) Implements IKarteiBl.DeleteData

        DeleteClicked(cancel)

        ' The dialog is asked to close only when the delete was not cancelled and closeDialog is
        ' True.
        If cancel OrElse Not closeDialog Then Exit Sub

        Dim cancelClose = False
        RaiseEvent CloseDialog(cancelClose)

    End Sub

    Public Sub DeleteClicked(ByRef cancel As Boolean)
        ' BeforeObjectDelete handlers can set cancel and stop the delete before any row is
        ' touched.
        RaiseEvent BeforeObjectDelete(cancel)
        If cancel Then Exit Sub

        ' Each row is archived before Delete, while its values are still readable. The DataView
        ' wraps the table returned by GetMainDatatable.
        For Each rv As DataRowView In New DataView(GetMainDatatable())
            If HasHistory Then HistoryBL.ArchiveDeletedRow(rv)
            rv.Delete()
        Next

        Dim savedataArgs As New IKarteiBl.SaveDataEventArgs With {.SenderFunction = IKarteiBl.SenderFunctionEnum.Delete}
        ' The lock is released only when this dialog is the one the user entered, meaning
        ' EntryDialogLevel equals DialogLevel.
        SaveData(EntryDialogLevel = DialogLevel, savedataArgs)
    End Sub

    '*** Klick auf OKButton *********************************
    'alle Änderungen werden übernommen
    'Neuer Satz wird aufgenommen
    '********************************************************
    Public Sub OkClicked(ByRef cancel As Boolean)

        cancel = False

        Dim savedataArgs As New IKarteiBl.SaveDataEventArgs With {.SenderFunction = IKarteiBl.SenderFunctionEnum.OkClicked}
        ' Same unlock rule as for delete. ObjectHasChanged is reset afterwards, so a pending
        ' geometry change does not count again.
        SaveData(EntryDialogLevel = DialogLevel, savedataArgs)
        ObjectHasChanged = False

        cancel = savedataArgs.Cancel

        ' DialogOK is raised only after a save found changes, or after a command button set
        ' DismissChanges. Its handlers receive cancel and can change it.
        If DataGisCommitted Then
            RaiseEvent DialogOK(cancel)
        End If

    End Sub

    Public Sub ShowHistory()
        If HasHistory Then HistoryBL.Show()
    End Sub

#End Region

#Region "texteinträge"

    Private Sub ApplyTextLabel()
        ' The label table is named after the dialog table plus "Label". For example, table
        ' "Parcel" needs an open "ParcelLabel". Without it, or when the table is not in the label
        ' list, nothing is done.
        Dim lst = Gcf.GetTextLabelTables(DataGIS)

        If Not lst.Contains(DlgInfo.Tabelle) OrElse Not MainGis.GisData.Table($"{DlgInfo.Tabelle}Label").Open Then Exit Sub

        Dim baseTable As String = MainGis.GisData.Selection.BaseTableName

        ' Makes sure the MapInfo selection is based on the dialog table before it is reopened.
        If baseTable <> DlgInfo.Tabelle Then
            Dim sel As String = GetSelectionNameCurrent()
            MainGis.GisData.CreateSelectionMiFromTable(sel, DlgInfo.Tabelle)
            baseTable = MainGis.GisData.Selection.BaseTableName
        End If

        Dim gis = GisExtensions.ToMixDataGis(MainGis.GisData)
        If gis IsNot Nothing Then
            Dim gisTableType As IGis.TableType = gis.Table(_DlgInfo.Tabelle).TableType
            Select Case gisTableType
                ' Tables of type None are not reopened in MapInfo.
                Case IGis.TableType.None
                Case Else
                    gis.OpenOrRefreshInMi(GetSelectionNameCurrent(), "BSelSQL", gisTableType, Globals.Info.GetQueryColumns(baseTable, True))
            End Select
        End If

        MainGis.GisApplication.RunMenuCommand(21100)

    End Sub

#End Region

#Region "specialButton"

    Public Sub RollbackMainTable()
        Dim sel = GetCurrentGraphikTableSelectionName
        sel = SelectionNameManager.GetBaseTableName(sel)
        DataGIS.Table(sel).Rollback()
    End Sub

    Public Function GetSpecialButtonPicIndex(controlInfo As Project.ManagementData.Config.GcfControlInfo) As Integer
        ' Val turns a missing or non-numeric entry into picture index 0.
        Dim picIndex As Integer = CInt(Val(controlInfo.GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.SpecialButtonPicIndex)))

        Return picIndex
    End Function

    Public Function GetSpecialButtonEnabled(controlInfo As Project.ManagementData.Config.GcfControlInfo) As Boolean
        Dim result As Boolean = False
        Dim cmd As String = controlInfo.GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.SpecialButtonExecuteMethod)
        ' Disabled unless a SpecialButtonGetEnabled handler sets result to True.
        RaiseEvent SpecialButtonGetEnabled(controlInfo, result)
        Return result
    End Function

    Public Function GetSpecialButtonCaption(controlInfo As Project.ManagementData.Config.GcfControlInfo) As String
        Dim caption As String = Nothing
        RaiseEvent SpecialButtonGetCaption(controlInfo, caption)
        ' In Visual Basic a string equals Nothing when it is empty too. Both an unset caption and
        ' "" fall back to Text1.
        If caption = Nothing Then
            Return controlInfo.Text1
        End If
        Return caption
    End Function

    Public Sub SpecialButtonHandler(controlInfo As Project.ManagementData.Config.GcfControlInfo)
        RaiseEvent SpecialButtonExecute(controlInfo)
    End Sub

    Public Function GetObjectButtonEnabled() As Boolean
        ' The object button is enabled only while the temporary object selection is open.
        Return DataGIS.Table(TmpObjectSelection).Open
    End Function

    Public Sub UpdatePufferObject()
        Dim sel = GetCurrentGraphikTableSelectionName
        ' The current graphic table's object is replaced from the first object in the temporary
        ' selection. Setting ObjectHasChanged makes the next DataHasChanges report a change, so
        ' the new object is saved.
        DataGIS.Table(sel).UpdateTableObjectWithFirstSelTabObject(TmpObjectSelection)
        ObjectHasChanged = True
    End Sub

    Public Sub DeletePufferobject()
        ' The base name is read from row 0 before the rows are deleted and the table closed,
        ' because afterwards it cannot be read. That base table is then committed.
        Dim sel As String = DataGIS.Table(TmpObjectSelection).GetRawValue("Basename", 0)
        DataGIS.Table(TmpObjectSelection).DeleteAllRows()
        DataGIS.Table(TmpObjectSelection).Close()
        DataGIS.Table(sel).Commit()
    End Sub

    Public ReadOnly Property PuffertObjectTabelIsReadonly As Boolean
        Get
            Return DataGIS.Table(TmpObjectSelection).ReadOnly
        End Get
    End Property

#End Region

#Region "CommandButton"

    Public Sub CommandButtonHandler(controlInfo As Project.ManagementData.Config.GcfControlInfo)
        ' With SaveData set, the record is applied both before the command, so it sees current
        ' data, and after it, so its results are fetched.
        Dim savedata = controlInfo.GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.SaveData).ToBool()
        If savedata Then ApplyData()

        Dim cmd As String = UpdateFunctionsBL.PrepareFunctionSelect(controlInfo.GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.CommandButtonExecuteMethod))
        Dim tablesModified = controlInfo.GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.CommandButtonModifiedTables)

        ' The modified-tables entry is a comma-separated list. When its first name is Mi or
        ' Mapinfo, the command runs in MapInfo, and no tables are queued for refresh.
        Dim tables = If(tablesModified.IsEmpty(True), New List(Of String), tablesModified.Split(","c).ToList())

        If tables.Any AndAlso tables.First.IsIn("Mi", "Mapinfo") Then
            MiDataGIS.Execute(cmd, True)
        Else
            ' With an empty list, the target falls back to the button's own table, then to the
            ' dialog's table. The command runs against the first name, and every listed table is
            ' queued for refresh. For example, "A,B" runs on A and refreshes A and B.
            If Not tables.Any Then tables.AddUnique(controlInfo.GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.CommandButtonOwnTable), True)
            If Not tables.Any Then tables.AddUnique(Gcf.GetDialogInfo(controlInfo.DialogId).Tabelle, False)
            DataGIS.Execute(cmd, tables.First(), True)
            AddModifiedTablesToRefresh(tables)
        End If

        If savedata Then ApplyData()

        ' DismissChanges marks the data as committed, so OkClicked raises DialogOK even without
        ' saved changes.
        If controlInfo.GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.DismissChanges).ConvertTo(Of Boolean)(False) Then
            DataGisCommitted = True
        End If
    End Sub

#End Region

#Region "cleanup"

    Public Sub CleanUp()

        ' Temporary tables of both name managers are closed before the inner dialogs are cleaned
        ' up.
        For Each t In SelectionNameManager.GetTempTableNames
            DataGIS.Table(t).Close()
        Next

        For Each t In FunctionSelNameManager.GetTempTableNames
            DataGIS.Table(t).Close()
        Next

        ' Errors from inner dialog cleanup are ignored, so the multi-editor box and GCF cleanup
        ' still run.
        Try
            CleanUpAllInnerDialogs()
        Catch
        End Try

        MultiEditorBoxBL?.CleanUp()
        Gcf.CleanUp()

    End Sub

    Private Sub CleanUpAllInnerDialogs()

        ' The filter uses DataTable expression syntax, where * is the LIKE wildcard. It selects
        ' this dialog's InnerDialog controls whose Funktion contains an InnerDialogId entry.
        Dim piInnerDialogs = Gcf.GetControlInfos($"DialogID = {DlgInfo.ID} AND TYP = '{"InnerDialog"}' AND Funktion LIKE '*{IGcfControlInfo.ItemNameEnum.InnerDialogId}=*'")
        If piInnerDialogs IsNot Nothing Then
            For Each piInnerDialog In piInnerDialogs
                ' Integer.Parse throws on a non-numeric id. Only ids above 0 raise the event,
                ' which carries the control's own Id, not the inner dialog id.
                Dim intId As Integer = Integer.Parse(piInnerDialog.GetFunktionItemValue(Contracts.Developer.IGcfControlInfo.ItemNameEnum.InnerDialogId))
                If intId > 0 Then RaiseEvent CleanUpInnerDialog(piInnerDialog.Id)
            Next
        End If

    End Sub

#End Region

    Public Sub FetchfirstcfgAdresse()
    End Sub

#Region "refresh modified tables"

    Public Sub RefreshModifiedTables(Optional additionalTables As List(Of String) = Nothing)
        Info.Debug.Write($"RefreshModifiedTables Start", "karteiBL")

        Dim modifiedTables = SelectionNameManager.GetModifiedTableNames()

        If modifiedTables.Any Then
            Info.Debug.Write("ModifiedTables: " + modifiedTables.Join(", "), "karteiBL")

            Dim groupTables = MiDataGIS.Table("gmGroupTable").GetDataTable(New List(Of String) From {"GroupId", "TableName", "TableRefresh", "TableDbPathId", "TableOpen"}).AsEnumerable()

            ' Only group entries with a database path that are open take part.
            Dim groupTableList As List(Of DataRow) = groupTables.Where(Function(row As DataRow) row.GetString("TableDbPathId") <> "" And row.GetBoolean("TableOpen")).ToList()

            ' A modified table with refresh mode "G" refreshes its whole group, while mode "T"
            ' refreshes only itself. Example: A (G, group 1), B (T, group 1) and C (T, group 2);
            ' modifying A refreshes A and B, and modifying C refreshes only C.
            Dim groupIds = groupTableList.Where(Function(g) g.GetString("TableRefresh") = "G" AndAlso modifiedTables.Contains(g.GetString("TableName"))).Select(Function(row As DataRow) row.GetString("GroupId")).Distinct().ToList()

            Dim groupTablesNames As List(Of String) = groupTableList.Where(Function(g) (g.GetString("TableRefresh") = "T" AndAlso modifiedTables.Contains(g.GetString("TableName"))) OrElse groupIds.Contains(g.GetString("GroupId"))).Select(Function(row As DataRow) row.GetString("TableName")).ToList()

            ' Extra tables from the caller are added without duplicates. They are refreshed only
            ' when at least one table was recorded as modified.
            groupTablesNames.AddRangeUnique(additionalTables)

            If groupTablesNames.Any Then

                For Each groupTable As String In groupTablesNames
                    DataGIS.Table(groupTable).Refresh()
                    Info.Debug.Write($"Server Refresh {groupTable}", "karteiBL RefreshModifiedTables")
                Next

                ' MapInfo temp tables are closed after the server refresh, so they do not keep
                ' showing old data.
                CloseMiTempTables(groupTablesNames)
            End If
        End If

        ' The returned list is cleared even when nothing was refreshed, so the same tables are not
        ' refreshed again on the next call.
        SelectionNameManager.GetModifiedTableNames.Clear()

        Info.Debug.Write($"RefreshModifiedTables End", "karteiBL")
    End Sub

    Public Sub AddModifiedTableToRefresh(tableName As String) Implements IKarteiBl.AddModifiedTableToRefresh
        SelectionNameManager.AddModifiedTable(tableName)
        ' The parent's manager records the table too, so the parent dialog refreshes it when it
        ' runs its own refresh.
        If ParentSelNameManager IsNot Nothing Then ParentSelNameManager.AddModifiedTable(tableName)
    End Sub

    Public Sub AddModifiedTablesToRefresh(tableNames As List(Of String))
        SelectionNameManager.AddModifiedTables(tableNames)
        If ParentSelNameManager IsNot Nothing Then ParentSelNameManager.AddModifiedTables(tableNames)
    End Sub

    ''' <summary>
    ''' Errors are written to the protocol and not rethrown, so a failed close does not stop the
    ''' refresh.
    ''' </summary>
    Private Sub CloseMiTempTables(tablesRefreshed As List(Of String))
        Try
            For Each t In ApplicationGis.Tables.GetList(True)
                Dim table = MiDataGIS.Table(t)
                ' Every temporary MapInfo table is closed, not only those built on refreshed
                ' tables.
                If table.Temporary Then
                    table.Close()
                    Info.Debug.Write($"Close TempTable {t}", "karteiBL CloseMiTempTables")
                End If
            Next
            ' The open selection is closed only when its base table was among those just
            ' refreshed.
            If MiDataGIS.Selection.BaseTableName.IsIn(tablesRefreshed) Then
                MiDataGIS.Selection.Close()
                Info.Debug.Write("Close Selection", "karteiBL CloseMiTempTables")
            End If

            ApplicationGis.Window(1008).Close()
        Catch ex As Exception
            Info.Protocol.Write(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' These three methods only forward dialog lifecycle points as events for handlers.
    ''' </summary>
    Public Sub DialogDataRefreshed()

        RaiseEvent AfterDialogDataRefreshed()
    End Sub

    Public Sub DialogOpened()
        RaiseEvent AfterDialogOpen()
    End Sub

    Public Sub DialogClosed()
        RaiseEvent AfterDialogClosed()
    End Sub


End Class
