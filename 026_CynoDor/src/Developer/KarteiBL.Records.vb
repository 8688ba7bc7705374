' Holds the data side of a card dialog: it finds the main table and primary key, builds the
' temporary selections a dialog needs, moves between records and fills KarteiDataSet for display.
' InitData prepares the main selection and then calls FetchRecord(0). Every later move goes
' through the private FetchRecord, which first saves, then rebuilds the current selection, the
' sub-control selections and the function selections in that order. Next it runs the update
' functions, writes the access log and copies the temporary tables into KarteiDataSet.
' SelectionNameManager and FunctionSelNameManager keep the temp table names that
' AddSelectionsToDataSet later reads back. Events hand dialogs, messages and extra selection work
' to the UI layer.
Option Explicit On
Imports CynoDor.Contracts.Ereignisse
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts
Imports CynoDor.Resources.Resources
Imports CynoDor.Shared.Error
Imports System.Linq.Expressions
Namespace Developer
Partial Public Class KarteiBL : Implements IKarteiBl

#Region "Data"
    ''' <summary>
    ''' ermittelt den Namen der Primary-Key-Spalte des aktuellen Datensatzes
    ''' </summary>
    Private Function CheckPrimaryKey(subSelExists As Boolean) As String
        ' wenn das Recordset nicht schreibgeschützt ist, muss geprüft werden, ob das Objekt bereits existiert
        ' geprüft wird anhand des Primary Keys, dieser muss aber noch ermittelt werden
        If Me.IsReadOnly Then Return ""
        ' Writable dialogs without dialog info also get an empty name, so the existence check
        ' below is skipped.
        If Me.DlgInfo.IsNull Then Return ""

        Dim pkName As String = Me.DlgInfo.Schluesselspalte
        If pkName <> "" Then
            ' The key value is read from the sub-dialog selection when one was prepared, otherwise
            ' from the normal selection.
            Dim selName As String = If(subSelExists = False, DataGis.Selection.Name, TmpSubdlgSelection)
            Dim table As Contracts.Gis.IGisData.ITable = DataGis.Table(selName)

            Dim pkColumns As List(Of IGisData.ITable.IColumn) = table.PrimaryKeyColumns
            ' If the key is already a declared primary-key column of the selection table, no
            ' duplicate count is needed and the plain column name is returned.
            If pkColumns.IsNotNull AndAlso pkColumns.Any(Function(x) x.Name = pkName) Then Return pkName

            ' Only the first row is checked; "0" and an empty value count as a not yet saved
            ' object and skip the count.
            Dim pkValue As String = ConvertToString(table.GetRawValue(pkName, 0), "")
            If pkValue <> "0" AndAlso pkValue <> "" Then
                ' Prüfen, ob das Objekt bereits existiert
                Dim tabelle As IGisData.ITable = Me.DataGis.Table(Me.DlgInfo.Tabelle)
                Dim sql As String = String.Empty
                Select Case tabelle.TableType
                    Case IGis.TableType.Bde
                        ' BDE tables are counted by their user table name and the raw column name;
                        ' character keys are quoted first.
                        If table.Column(pkName).DataTyp = IGisData.ITable.IColumn.ColDataType.CHARS Then pkValue = table.HandleQuotes(pkValue)
                        selName = tabelle.UserTableName
                        sql = String.Format("SELECT COUNT(*) FROM {0} WHERE {1}={2}", selName, pkName, pkValue)
                    Case IGis.TableType.SqlServer, IGis.TableType.Oracle, IGis.TableType.SQLite
                        If table.Column(pkName).DataTyp = IGisData.ITable.IColumn.ColDataType.CHARS Then pkValue = table.HandleQuotes(pkValue)
                        ' SQL Server, Oracle and SQLite use the SQL names of table and column, and
                        ' pkName is switched to the SQL column name, so the caller gets that name
                        ' back here.
                        sql = String.Format("SELECT COUNT(*) FROM {0} WHERE {1}={2}", tabelle.NameSql, tabelle.Column(pkName).NameSql, pkValue)
                        pkName = tabelle.Column(pkName).NameSql
                End Select

                Dim rowCount As String = tabelle.ExecuteScalar(sql, True)
                ' More than one row with the same key raises ShowPrimKeyDlg so the handler can
                ' resolve it, and the count is run again. For example, 3 rows before and 1 after
                ' raises RefreshSubSelection; if 2 or more remain, nothing further happens.
                If Integer.Parse(rowCount) > 1 Then
                    RaiseEvent ShowPrimKeyDlg(Me.DlgInfo, pkValue)
                    rowCount = tabelle.ExecuteScalar(sql, True)
                    If Integer.Parse(rowCount) = 1 Then RaiseEvent RefreshSubSelection()
                End If

            End If
        End If
        Return pkName
    End Function
    ''' <summary>
    ''' A history component is only built for writable dialogs whose Gcf reports history; HasHistory
    ''' then mirrors whether its initialisation succeeded.
    ''' </summary>
    Private Sub InitHistoryBL()
        If Me.IsReadOnly = False AndAlso Me.Gcf.HasHistory Then
            Me.HistoryBL = New HistoryBL(Me, Me.DataGis, Me.Gcf)
            Me.HistoryBL.InitHistory()
            Me.HasHistory = Me.HistoryBL.IsInitialized
        End If
    End Sub
    Private Sub InitObjektgestaltungBL()
        ' The layout component is only created for writable dialogs when the application info
        ' enables it.
        If Me.IsReadOnly = False AndAlso Me.Gcf.GetApplicationInfo.Objektgestaltung Then
            Me.ObjektgestaltungBL = New Objektgestaltung.ObjektgestaltungBL("", Me.DataGis)
        End If
    End Sub
    Private Sub InitMultiEditorBoxBL()
        ' Only the first MultiEditorBox control of the dialog is bound; any further ones are
        ' ignored.
        Dim controls() As GcfControlInfo = Me.Gcf.GetAllControlInfosByTyp(Me.DlgInfo.Id, "MultiEditorBox")
        If controls.IsNotNull Then
            Me.MultiEditorBoxBL = New MultiEditorBoxBL(Me, controls(0))
        End If
    End Sub
    ' Eine Unterkarteikarte ist einer Zeile einer Untertabelle einer höheren Karteikarte zugeordnet
    ' Anhand dieser Zeile müssen alle Zusammenhänge für die Unterkarteikarte erstellt werden.
    ' Mit den Zusammenhängen wird die Haupttabelle ermittelt, die Selection erstellt und gepositioniert.
    Private Function PrepareMainSelectionFromGrafikTab() As Boolean

        ' The Finally block always closes tmpGrafikSelection, whether this returns True or False
        ' or throws.
        Try
            Dim LinkInfos() As ILink.LinkInfo = Gcf.LinkBL.GetLinkInfos(Me.DlgInfo.Grafiktabelle, Me.DlgInfo.Tabelle)
            ' Without a link between the graphic table and the dialog table no sub-selection can
            ' be built, so an exception is raised.
            If LinkInfos.IsNull Then Throw New Exception(String.Format(ERR_0023, Me.DlgInfo.Grafiktabelle, Me.DlgInfo.Tabelle, Gcf.FileName))
            ' Grafiksatz ermitteln, der den Satz in der Untertabelle enthält
            DataGis.CreateTempTableFromSelection("tmpGrafikSelection")
            ' TmpSubdlgSelection receives the dialog-table rows linked to the graphic rows;
            ' InitData later reads it when subSelExists is True.
            DataGis.CreateTempTable("tmpGrafikSelection", TmpSubdlgSelection, LinkInfos)
            If DataGis.Table(TmpSubdlgSelection).Rows.Count < 1 Then
                If Not IsReadOnly Then
                    ' With no linked row, a writable dialog asks whether to create one; a No
                    ' closes the sub-selection and returns False.
                    If AskForCopyNewObject(Me.DlgInfo.Grafiktabelle, 1, Me.DlgInfo.Tabelle) = False Then
                        DataGis.Table(TmpSubdlgSelection).Close()
                        Return False
                    End If
                    Dim dataTable As DataTable = DataGis.Table(Me.DlgInfo.Tabelle).GetDataTable(-1, -1)
                    Dim newDataRow As DataRow = dataTable.NewRow
                    ' The new row gets the link target key filled from the link source key of the
                    ' first graphic row, so it is linked to that graphic object.
                    Dim substValue As String = DataGis.Table("tmpGrafikSelection").GetRawValue(LinkInfos(0).VonTabKey, 0)
                    newDataRow(LinkInfos(0).NachTabKey) = substValue
                    dataTable.Rows.Add(newDataRow)
                    DataGis.Table(Me.DlgInfo.Tabelle).SaveDataTable(dataTable)
                    ' After saving, the sub-selection is rebuilt through MainGis so it now holds
                    ' the new row.
                    MainGis.GisData.CreateTempTable("tmpGrafikSelection", TmpSubdlgSelection, LinkInfos)
                Else

                    ' In a read-only dialog the empty sub-selection is only closed, and True is
                    ' still returned.
                    DataGis.Table(TmpSubdlgSelection).Close()
                End If
            End If
            Return True
        Finally
            DataGis.Table("tmpGrafikSelection").Close()
        End Try
    End Function

    Private Function AskForCopyNewObject(selTableName As String, count As Integer, newTableName As String) As Boolean
        ' Only a count of 1 leads to the yes/no question; any other count throws an InfoException
        ' with WRN_0013.
        If count = 1 Then
            Dim answer As Boolean
            ' The answer is filled by RaiseYesOrNoDialog and returned as is.
            RaiseYesOrNoDialog(String.Format(DLG_0236, selTableName.ToUpper, Environment.NewLine, newTableName.ToUpper), answer)
            Return answer
        Else
            Throw New InfoException(WRN_0013)
        End If
    End Function
    Private Function AskForCreateNewObject(mainTable As String) As Boolean
        Dim answer As Boolean
        RaiseYesOrNoDialog(String.Format(DLG_0237, Environment.NewLine, mainTable.ToUpper), answer)
        Return answer
    End Function
    Private Sub GetMainDialog()
        ' Die Untertabelle in der aktuellen Selection muss einer Zeile in der Haupttabelle zugeordnet sein.
        ' Die Haupttabelle ist so zu ermitteln
        Dim mainTable As String = "-"
        ' A main dialog needs no further lookup, so the whole search runs only for sub dialogs.
        If DlgInfo.HauptDialog Then
        Else
            Try
                ' The branches below are the same as in InitData: a BDE base table or a non-BDE
                ' selection is copied directly into tmpPrepareMainSelection1. A non-BDE table over
                ' a BDE base is copied through the key column, the selection is reset to the table
                ' and the default selection name is registered for the dialog table.
                Dim selTable As IGisData.ITable = DataGis.Table(DataGis.Selection.BaseTableName)
                Select Case selTable.TableType
                    Case IGis.TableType.Bde
                        DataGis.CreateTempTableFromSelection("tmpPrepareMainSelection1")
                        SelectionNameManager.Add("tmpPrepareMainSelection1", "")
                    Case Else
                        ' Der Selection BDE ein Satz zugeordnet ist, wird hier die Haupttabelle (BDE) bestimmt.
                        ' Eine BDE kann nach mehr als einer Tabelle (GIS, RAT und DBF) verlinkt sein.
                        Select Case DataGis.Selection.BaseTableType
                            Case IGis.TableType.Bde
                                DataGis.CreateTempTableFromSelection("tmpPrepareMainSelection1", DlgInfo.Schluesselspalte, selTable.TableType)
                                DataGis.Selection.Set(selTable.TableType, selTable.Name)
                                SelectionNameManager.Add("tmpPrepareMainSelection1", "")
                                SelectionNameManager.Add(DataGis.DefaultSelectionTableName, DlgInfo.Tabelle)
                            Case Else
                                DataGis.CreateTempTableFromSelection("tmpPrepareMainSelection1")
                                SelectionNameManager.Add("tmpPrepareMainSelection1", "")
                        End Select
                End Select
                ' Each other main dialog is tried in turn; the first one whose table is linked to
                ' this dialog's table and gets at least one linked row becomes the current
                ' DlgInfo.
                For Each dialogInfo As GcfDialogInfo In Me.Gcf.GetDialogInfos
                    If dialogInfo.HauptDialog AndAlso Not dialogInfo.Id = Me.DlgInfo.Id Then
                        mainTable = dialogInfo.Tabelle
                        If Gcf.LinkBL.LinkExists(Me.DlgInfo.Tabelle, dialogInfo.Tabelle) Then
                            Dim linkInfos() As ILink.LinkInfo = Gcf.LinkBL.GetLinkInfos(Me.DlgInfo.Tabelle, dialogInfo.Tabelle)
                            If linkInfos.IsNotNull Then
                                MainGis.GisData.CreateTempTable("tmpPrepareMainSelection1", "tmpPrepareMainSelection2", linkInfos)
                                SelectionNameManager.Add("tmpPrepareMainSelection2", "")
                                If DataGis.Table("tmpPrepareMainSelection2").Rows.Count > 0 Then
                                    ' The linked rows become the new selection of the main table,
                                    ' and the method returns before the InfoException is thrown.
                                    DataGis.CreateSelectionFromTable("tmpPrepareMainSelection2", dialogInfo.Tabelle)
                                    Me.DlgInfo = dialogInfo
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                ' No main dialog matched; the message carries the last table tried, or "-" if no
                ' other main dialog exists.
                Throw New InfoException(String.Format(WRN_0010, mainTable))
            Finally
                ' The main table is written to the debug log on every path, including the
                ' exception path.
                ApplicationInfoDev.GetInfo.Debug.Write(String.Format("Haupttabelle {0}", mainTable), "KarteiBL GetMainDialog")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Builds the main selection under the name from GetSelectionNameMain, refuses an empty result
    ''' and fetches the first record.
    ''' </summary>
    Private Sub InitData(subSelExists As Boolean)
        Dim gotoFirstRecord As Boolean
        ' A new DataSet replaces any earlier one, so tables from a previous initialisation are not
        ' carried over.
        Me.KarteiDataSet = New DataSet()

        Dim selNameMain As String = Me.GetSelectionNameMain()

        ApplicationInfoDev.GetInfo.Debug.Write(String.Format("GetSelectionNameMain {0}", selNameMain), "KarteiBL InitData")
        If subSelExists Then
            ' With a prepared sub-selection, the main selection is copied from TmpSubdlgSelection
            ' for the dialog table; synchronisation runs only when that table is BDE.
            DataGis.CreateTempTableFromTable(TmpSubdlgSelection, selNameMain, Me.DlgInfo.Tabelle)
            gotoFirstRecord = DataGis.Table(TmpSubdlgSelection).TableType = IGis.TableType.Bde
        Else
            Dim selTable As IGisData.ITable = DataGis.Table(DataGis.Selection.BaseTableName)
            Select Case selTable.TableType
                Case IGis.TableType.Bde
                    ' A BDE base table is copied directly and always leads to the synchronisation
                    ' check.
                    DataGis.CreateTempTableFromSelection(selNameMain)
                    gotoFirstRecord = True
                Case Else
                    ' Der Selection BDE ein Satz zugeordnet ist, wird hier die Haupttabelle (BDE) bestimmt.
                    ' Eine BDE kann nach mehr als einer Tabelle (GIS, RAT und DBF) verlinkt sein.
                    Select Case DataGis.Selection.BaseTableType
                        Case IGis.TableType.Bde
                            ' For a non-BDE table over a BDE base, the selection is copied through
                            ' the key column and then switched to the table itself.
                            DataGis.CreateTempTableFromSelection(selNameMain, DlgInfo.Schluesselspalte, selTable.TableType)
                            DataGis.Selection.Set(selTable.TableType, selTable.Name)
                            SelectionNameManager.Add(DataGis.DefaultSelectionTableName, DlgInfo.Tabelle)
                        Case Else
                            DataGis.CreateTempTableFromSelection(selNameMain)
                    End Select
                    gotoFirstRecord = False
            End Select
        End If

        ' The sub-selection is no longer needed once it has been copied into the main selection.
        DataGis.Table(TmpSubdlgSelection).Close()
        ' An empty main selection stops initialisation, so FetchRecord(0) always has at least one
        ' row here.
        If DataGis.Table(selNameMain).Rows.Count = 0 Then
            Throw New Exception(ERR_0024)
        End If
        If gotoFirstRecord Then
            InitSynchronisation()
        End If
        FetchRecord(0)
    End Sub
    ''' <summary>
    ''' Sets SyncReadonly and tells the user when the main selection contains records that belong to
    ''' another synchronisation job.
    ''' </summary>
    Private Sub InitSynchronisation()
        ' Ermittelt nach dem Start, der Suche oder dem Datenabgleich, ob es neue zu bearbeitende Datensätze gibt
        ' Das Synchronisations-Flag
        Dim useSync As Boolean = False
        Dim selName As String = Me.GetSelectionNameMain()

        ' Key zur Master-Sync-Tabelle
        Dim syncKeyTable As String = ApplicationInfoDev.GetInfoDev.GetSyncStartTable(Me.Gcf)
        SyncReadonly = False
        ' Synchronisation is active only when a non-blank sync start table is configured;
        ' otherwise SyncReadonly stays False.
        If syncKeyTable.IsNotNull AndAlso syncKeyTable.Trim.Length > 0 Then useSync = True
        If useSync Then
            ' Lesen des heutigen Synch-Key-Master-Table, es dürfen nur Datensätze bearbeitet werden die nicht älter als der heutige Synch-Key-Master-Table
            Dim keySync_ID As Integer = CInt(SynchronisationsBaseBL.GetSyncId(syncKeyTable, MainGis.GisData))
            Dim columSync As String = SynchronisationsBaseBL.ColumAuftragsId
            ' Selections without the sync column are not checked.
            If DataGis.Table(selName).Column(columSync).Exists Then
                Try
                    Dim expression As String
                    ' Selection mit allen Datensätzen, deren Auftrags-Id weder 0 noch gleich Key_Id ist.
                    ' Bemerkung: Wenn ein Record den Wert "0" in der Spalte tis_auftragsid hat, ist er ein Datensatz, der neu hinzugekommen ist und
                    '            noch nicht auf irgendeinem Gerät bearbeitet wird.
                    expression = String.Format("Not ({0} = 0 or {1} = {2})", columSync, columSync, keySync_ID)
                    DataGis.CreateTempTable(selName, "tmpSyncTest", expression)
                    ' eine Liste, die nur die Sync-Spalte beinhaltet
                    Dim columnList As New List(Of String) From {columSync}
                    Dim dataTable As DataTable = DataGis.Table("tmpSyncTest").GetDataTable(columnList)
                    ' hier wird die Tabelle in ein View umgewandelt
                    Dim dataView As DataView = New DataView(dataTable)
                    ' Any remaining row makes the dialog read-only for synchronisation.
                    If dataView.Count > 0 Then
                        SyncReadonly = True
                        ' Wenn das View nach der Umwandlung einen oder mehr Einträge enthält, wird eine Message ausgegeben von der Form 
                        Dim text As String
                        Dim id As Integer
                        ' A single row names its job id in WRN_0100; two or more rows get the
                        ' general text WRN_0099.
                        If dataView.Count = 1 Then
                            id = CInt(dataView(0)(columSync))

                            text = String.Format(WRN_0100, id, Environment.NewLine)
                        Else
                            text = WRN_0099
                        End If
                        RaiseEvent ShowMessage(text)
                    End If
                Finally
                    ' The test table is closed even if building the view or raising the message
                    ' throws.
                    DataGis.Table("tmpSyncTest").Close()
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' fetches the first record
    ''' </summary>
    ''' <returns>True=success, False=failure</returns>
    Public Function FetchFirstRecord() As Boolean Implements IKarteiBl.FetchFirstRecord
        ' Each navigation method sets only SenderFunction and passes a target index to the private
        ' FetchRecord, which clamps it. For example, FetchPrevRecord at position 0 asks for -1 and
        ' still lands on 0.
        Dim e As New IKarteiBl.SaveDataEventArgs() With {.SenderFunction = IKarteiBl.SenderFunctionEnum.FirstRecord}
        Return FetchRecord(0, e)
    End Function
    Public Function FetchPrevRecord() As Boolean Implements IKarteiBl.FetchPrevRecord
        Dim e As New IKarteiBl.SaveDataEventArgs() With {.SenderFunction = IKarteiBl.SenderFunctionEnum.PreviousRecord}
        Return FetchRecord(DataPosition - 1, e)
    End Function
    Public Function FetchNextRecord() As Boolean Implements IKarteiBl.FetchNextRecord
        Dim e As New IKarteiBl.SaveDataEventArgs() With {.SenderFunction = IKarteiBl.SenderFunctionEnum.NextRecord}
        Return FetchRecord(DataPosition + 1, e)
    End Function

    Public Function FetchLastRecord() As Boolean Implements IKarteiBl.FetchLastRecord
        Dim e As New IKarteiBl.SaveDataEventArgs() With {.SenderFunction = IKarteiBl.SenderFunctionEnum.LastRecord}
        Return FetchRecord(DataCount - 1, e)
    End Function
    ''' <summary>
    ''' Used by InitData; the sender stays Undefined and becomes FetchRecord in the private
    ''' overload.
    ''' </summary>
    Public Function FetchRecord(index As Integer) As Boolean
        Dim e As New IKarteiBl.SaveDataEventArgs()
        Return FetchRecord(index, e)
    End Function
    ''' <summary>
    ''' Returns False when saving is cancelled or any step throws; exceptions are not rethrown but
    ''' passed to SetApplicationLock when the lock is released.
    ''' </summary>
    Private Function FetchRecord(index As Integer, ByRef e As IKarteiBl.SaveDataEventArgs) As Boolean
        ' Muss, wenn bereits ein Datensatz gefetcht wurde, das FetchRecord aufgrund Programmlogik
        ' sicher beendet werden, da sonst die Anzeige nicht einem aktualisiert wird
        ' u.U. funktioniert das Speichern trotzdem
        Dim exception As Exception = Nothing
        ' The application lock is taken first, and the Finally block releases it on every path,
        ' including the early return on Cancel.
        SetApplicationLock(True, AppLockSender.FetchRec)
        Try
            If (e.SenderFunction = IKarteiBl.SenderFunctionEnum.Undefined) Then e.SenderFunction = IKarteiBl.SenderFunctionEnum.FetchRecord
            ' Pending changes are saved before leaving the current record; e is ByRef, so the
            ' caller sees any Cancel set during saving.
            SaveData(True, e)
            If e.Cancel Then Return False
            Me.ObjectHasChanged = False
            ' The index is clamped to the valid range: with DataCount 5, a request for 7 becomes 4
            ' and one for -1 becomes 0.
            If index < 0 Then index = 0
            If index > DataCount - 1 Then index = DataCount - 1
            ' The dataset is emptied before the selections are rebuilt, so
            ' CreateSingleControlSelection does not add tables now; AddSelectionsToDataSet fills
            ' it later.
            KarteiDataSet.Tables.Clear()
            ' alle Selections erstellen, die für das Funktionsupdate benötigt werden
            CreateAllSelections(index)
            Dim needSelectionsCreated As Boolean
            ' A handler can ask for all selections to be built a second time, for example after it
            ' has changed the data they depend on.
            RaiseEvent AfterSelectionsCreated(needSelectionsCreated)
            If needSelectionsCreated Then
                CreateAllSelections(index)
            End If
            If Me.MultiEditorBoxBL.IsNotNull Then Me.MultiEditorBoxBL.CreateControlSelections()
            Dim disable As Boolean
            ' Once a handler disables NoDialogOpenUpdate it stays False, and the update functions
            ' run from then on.
            If NoDialogOpenUpdate Then
                ' synchronizes functions from DialogBL
                RaiseEvent DisableNoDialogOpenUpdate(disable)
                If disable Then NoDialogOpenUpdate = False
            End If
            If Not NoDialogOpenUpdate Then
                UpdateFunctionsBL.ExecuteFunctions()
                ' Update functions can list tables whose selections must be built again after they
                ' have run.
                If UpdateFunctionsBL.TablesToReselect.Count > 0 Then RecreateSelections()
            End If
            LogEntry()
            RaiseEvent BeforeDialogSet()
            ' The data tables are added between BeforeDialogSet and AfterDialogSet, and
            ' DataPositionChanged reports the position set in CreateCurrentSelection.
            AddSelectionsToDataSet()
            RaiseEvent DataPositionChanged(DataPosition)
            RaiseEvent AfterDialogSet()
            Return True
        Catch ex As Exception
            exception = ex
            Return False
        Finally
            If exception.IsNotNull Then SetApplicationLock(False, AppLockSender.FetchRec, exception) Else SetApplicationLock(False, AppLockSender.FetchRec)
        End Try
    End Function

    Private Sub LogEntry()
        Dim pkValue As String = String.Empty
        Dim dlgName As String
        Dim table As IGisData.ITable
        Dim dt As DataTable
        Dim appName As String
        ' The table StartNET1 is never logged, and nothing is written while the access log is
        ' disabled.
        If Me.DlgInfo.Tabelle = "StartNET1" Then Exit Sub
        If Not ApplicationInfoDev.GetInfo.AccessLog.Enabled Then Exit Sub
        table = DataGis.Table(GetSelectionNameCurrent)
        If Not IsNothing(table) Then
            dt = table.GetDataTable
            If dt.IsNotNull Then
                Dim pk As String = Me.GetPrimaryKeyCol
                ' The key value is logged only if the key column exists in the current selection;
                ' it is taken from its first row, otherwise an empty value is logged.
                If Not pk.IsEmpty AndAlso dt.Columns.Contains(pk) Then pkValue = CStr(table.GetRawValue(pk, 0))
            End If
        End If
        ' The dialog level is appended in brackets except at level 0, for example "Leitung (2)" or
        ' just "Leitung".
        dlgName = String.Concat(Me.DlgInfo.Tabelle, If(Me.DialogLevel = 0, String.Empty, String.Format(" ({0})", Me.DialogLevel)))
        appName = "Karteikarte"
        If Me.Gcf.IsNotNull Then appName = Me.Gcf.AppName
        ApplicationInfoDev.GetInfo.AccessLog.WriteLog(appName, dlgName, pkValue)
    End Sub
    ''' <summary>
    ''' Reads the primary key from CFG_METARELATIONEN, using the row whose Table is the dialog table
    ''' and whose Key is PrimaryKey. Falls back to the dialog's key column.
    ''' </summary>
    Private ReadOnly Property GetPrimaryKeyCol As String
        Get
            ' The result is cached in _pkName; the query runs again only while the cached name is
            ' null or empty.
            If _pkName.IsNullOrEmpty Then
                Dim where As String = String.Format("Table = {0} And Key = {1}", MiDataGIS.HandleQuotes(Me.DlgInfo.Tabelle), MiDataGIS.HandleQuotes("PrimaryKey"))

                _pkName = MiDataGIS.Table("CFG_METARELATIONEN").ExecuteScalar(String.Format("Select Value From {0} WHERE {1}", "CFG_METARELATIONEN", where), True)
                If _pkName.IsEmpty Then
                    _pkName = DlgInfo.Schluesselspalte
                End If
            End If
            Return _pkName
        End Get
    End Property
    ''' <summary>
    ''' Rebuilds only the control selections named by the update functions, which need not be the
    ''' same as the whole set.
    ''' </summary>
    Private Sub RecreateSelections()
        Dim lSelectionNames As List(Of GcfControlInfo)
        lSelectionNames = New List(Of GcfControlInfo)
        For Each tableName As String In UpdateFunctionsBL.TablesToReselect
            Dim baseTableName As String = GetBaseTableNameFromSelectionName(tableName)
            ' Selections of the dialog's own table are skipped.
            If baseTableName.IsEqual(Me.DlgInfo.Tabelle, True) Then Continue For
            Dim parts() As String = tableName.Split("_"c)
            ' The control id is the text after the last underscore, so a name ending in "_345"
            ' rebuilds the selection of control 345; a non-numeric ending makes Integer.Parse
            ' throw.
            Dim controlId As Integer = Integer.Parse(parts(parts.GetUpperBound(0)))
            Dim ctlInfo As GcfControlInfo = Me.Gcf.GetControlInfo(controlId)
            lSelectionNames.Add(ctlInfo)
        Next
        If lSelectionNames.Count > 0 Then CreateControlSelections(lSelectionNames)
    End Sub
#Region "Create Selections"
    ''' <summary>
    ''' The order matters: sub-control and function selections are built from the current selection,
    ''' so it must exist first.
    ''' </summary>
    Private Sub CreateAllSelections(index As Integer)
        ApplicationInfoDev.GetInfo.Debug.Write("BEGIN", "KarteiBL CreateAllSelections")
        CreateCurrentSelection(index)
        RaiseEvent BeforeSubDataSelectionsCreated()
        CreateSubDataSelections()
        CreateFunctionSelections()
        ApplicationInfoDev.GetInfo.Debug.Write("END", "KarteiBL CreateAllSelections")
    End Sub
    Private Sub CreateCurrentSelection(index As Integer)
        ' The position is stored before the selection is built, so DataPosition already holds the
        ' new index when the events are raised.
        _dataPosition = index
        Dim mainSelName As String = GetSelectionNameMain()
        Dim curSelName As String = GetSelectionNameCurrent()

        Dim mainTable As IGisData.ITable = DataGis.Table(mainSelName)
        Dim primKeyCol As String = mainTable.PrimaryKeyColumn
        ' The current selection holds the main-selection rows whose primary key equals the value
        ' in row index.
        Dim primKeyValue As String = CStr(mainTable.GetRawValue(primKeyCol, index))
        DataGis.CreateTempTable(mainSelName, curSelName, primKeyCol, primKeyValue, True)
        CheckPrimaryKeyValue(curSelName)

        ' Grafik selection if needed
        If Me.DlgInfo.Grafiktabelle.IsNotEmpty Then
            Dim selName As String = GetSelectionNameCurrentGrafik()
            Dim linkInfos() As ILink.LinkInfo = Gcf.LinkBL.GetLinkInfos(Me.DlgInfo.Tabelle, Me.DlgInfo.Grafiktabelle)
            Me.MainGis.GisData.CreateTempTable(curSelName, selName, linkInfos)
        End If
    End Sub
    Private Sub CreateSubDataSelections()
        ' eintragen aller SelectionsInfo Controls
        ' alle SelectionsInfos, die sich im Layer_1 befinden, müssen nun verarbeitet werden
        Dim selControls() As GcfControlInfo = Me.Gcf.GetSelectionAndContainerControlInfos(Me.DlgInfo.Id, 0L)
        CreateControlSelections(selControls)
    End Sub
    Private Sub CreateControlSelections(ctlInfos As IEnumerable(Of GcfControlInfo))
        If ctlInfos Is Nothing Then Exit Sub
        For Each selInfo As GcfControlInfo In ctlInfos
            CreateSingleControlSelection(selInfo)
        Next
    End Sub
    ''' <summary>
    ''' Builds the temp table behind one control. For box controls it follows the control's link
    ''' from the current selection; for container controls it walks their children.
    ''' </summary>
    Friend Sub CreateSingleControlSelection(ctlInfo As GcfControlInfo)
        ApplicationInfoDev.GetInfo.Debug.Write(String.Format("BEGIN ID={0}", ctlInfo.Id), "KarteiBL CreateSingleControlSelection")
        Dim tablename As String
        Dim isSpecialSelect As Boolean = False
        Dim orderBy As String = Nothing
        If ctlInfo.Typ = "DocumentBox" OrElse ctlInfo.Typ = "DialogBox" OrElse ctlInfo.Typ = "LinkBox" Then
            Dim selectionName As String = GetSelectionNameControl(ctlInfo)
            Dim lInfos() As ILink.LinkInfo = GetDialogBoxLinkInfo(ctlInfo)
            ' A box without link info must carry a Link or a SpecialSelect entry in its function,
            ' otherwise an exception is thrown. Only a SpecialSelect leads to an action here,
            ' through SpecialSelectExecute.
            If lInfos.IsNull Then
                Dim ret As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Link)
                If ret = "" Then
                    ret = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.SpecialSelect)
                    If ret <> "" Then isSpecialSelect = True
                End If

                If ret = "" Then Throw New Exception(String.Concat(ctlInfo.Typ.ToString, ", ID ", ctlInfo.Id, ": In der Spalte Funktion muss die LinkID oder ein SpecialLink definiert werden."))
            Else
                ' A link with a defined connection type reads from the graphic selection when the
                ' dialog has a graphic table; all other links read from the current selection.
                If lInfos(0).Verbindung <> ILink.LinkVerbindung.Undefiniert AndAlso Me.DlgInfo.Grafiktabelle <> "" Then
                    tablename = GetSelectionNameCurrentGrafik()
                Else
                    tablename = GetSelectionNameCurrent()
                End If

                ' The link target table must be open, otherwise a WarningException names the
                ' table.
                If Not DataGis.Table(lInfos(0).NachTab).Open Then Throw New WarningException(String.Format(WRN_0030, lInfos(0).NachTab.ToUpper, Environment.NewLine))

                Select Case ctlInfo.Typ
                    Case "DialogBox", "DocumentBox"
                        ' Only DialogBox and DocumentBox are sorted; LinkBox keeps orderBy as
                        ' Nothing.
                        orderBy = BaseBoxGetOrderBy(ctlInfo)
                End Select

                Dim where As String = BaseBoxGetWhere(ctlInfo)
                DataGis.CreateTempTable(tablename, selectionName, lInfos, where, orderBy)
            End If

            If isSpecialSelect Then RaiseEvent SpecialSelectExecute(ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.SpecialSelect), selectionName)
            ' Tables are replaced in the dataset only when it is already filled, as during
            ' RecreateSelections; during a full fetch the dataset was cleared and
            ' AddSelectionsToDataSet adds them later.
            If KarteiDataSet.Tables.Count > 0 Then
                RemoveDataTable(selectionName)
                AddDataTable(DataGis.Table(selectionName).GetDataTable())
            End If
        ElseIf ctlInfo.Typ = "TabBox" OrElse ctlInfo.Typ = "TabBoxPage" OrElse ctlInfo.Typ = "GroupBox" Then
            ' Tab pages and group boxes have no selection of their own; the call recurses into
            ' their child controls.
            CreateControlSelections(Me.Gcf.GetSelectionAndContainerControlInfos(ctlInfo.DialogId, ctlInfo.Id))
        End If
        ApplicationInfoDev.GetInfo.Debug.Write(String.Format("END ID={0}", ctlInfo.Id), "KarteiBL CreateSingleControlSelection")
    End Sub
    ''' <summary>
    ''' Creates all selections used by control functions
    ''' </summary>
    ''' <remarks>a function can also be used by other functions which isn't on the current dialog,
    ''' so all functions must be checked</remarks>
    Private Sub CreateFunctionSelections()
        'Make for each control With a function a selection 
        Dim ctlInfosWFunction() As GcfControlInfo = UpdateFunctionsBL.GetAllCtlsWithFunctions(CType(Me.DlgInfo.Id, Integer))
        ' Function selection names start with "tmpKartei_{level}_{dialog id}_F_"; for level 0 and
        ' dialog 12 that is "tmpKartei_0_12_F_".
        Dim functionSelPrefix As String = String.Format("tmpKartei_{0}_{1}_F_", Me.DialogLevel.ToString, Me.DlgInfo.Id.ToString)
        If ctlInfosWFunction.IsNotNull AndAlso ctlInfosWFunction.GetLength(0) > 0 Then
            ' Names are assigned only once, while the manager holds no base tables; later calls
            ' reuse them.
            If Not FunctionSelNameManager.GetBaseTableNames().Any Then
                For Each ctlInfo As GcfControlInfo In ctlInfosWFunction
                    Dim basetableName As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Tabelle)
                    ' Each base table is registered once, and the dialog's own table gets no
                    ' function selection.
                    If basetableName.IsNotEmpty AndAlso
                            Not FunctionSelNameManager.ContainsBaseTable(basetableName) AndAlso
                            basetableName <> Me.DlgInfo.Tabelle Then
                        '  choose a shorter temp name
                        Dim tempTableName As String
                        ' Long names are shortened. With the prefix above, "Strassenabschnitt"
                        ' becomes "tmpKartei_0_12_F_Stras". If that name is taken, the counter
                        ' gives "...F_Stra1", then "...F_Stra2", and so on until a free one is
                        ' found.
                        If basetableName.Length > 10 Then
                            tempTableName = String.Concat(functionSelPrefix, basetableName.Substring(0, 5))

                            If FunctionSelNameManager.ContainsTempTable(tempTableName) Then
                                Dim counter As Integer = 0
                                Do
                                    counter += 1
                                    tempTableName = String.Concat(functionSelPrefix, basetableName.Substring(0, 4), counter.ToString)
                                Loop While FunctionSelNameManager.ContainsTempTable(tempTableName)
                            End If
                        Else
                            tempTableName = String.Concat(functionSelPrefix, basetableName)
                        End If

                        FunctionSelNameManager.Add(tempTableName, basetableName)
                    End If
                Next
            End If
        End If

        If FunctionSelNameManager Is Nothing Then Exit Sub
        ' Each registered function table is rebuilt on every fetch from the current selection
        ' through the link between the dialog table and that table.
        For Each tableName As String In FunctionSelNameManager.GetBaseTableNames()
            Dim linkInfos() As ILink.LinkInfo = Gcf.LinkBL.GetLinkInfos(Me.DlgInfo.Tabelle, tableName)
            DataGis.CreateTempTable(GetSelectionNameCurrent(), FunctionSelNameManager.GetTempTableName(tableName), linkInfos)
        Next
    End Sub
#End Region 'Create Selections
    ''' <summary>
    ''' Adds non current data tables in the dataset
    ''' </summary>
    Private Sub AddSelectionsToDataSet()

        ApplicationInfoDev.GetInfo.Debug.Write("BEGIN", "KarteiBL AddSelectionsToDataSet")
        Dim mainSelName As String = GetSelectionNameMain()
        Dim grafikSelName As String = GetSelectionNameGrafik()
        ' Sub-control selections come from SelectionNameManager; tables that return no DataTable
        ' are skipped.
        For Each selectionName As String In SelectionNameManager.GetTempTableNames()
            If selectionName = mainSelName OrElse selectionName = grafikSelName Then Continue For
            Dim dataTable As DataTable = DataGis.Table(selectionName).GetDataTable()
            If dataTable.IsNotNull Then AddDataTable(dataTable)
        Next
        ' Datasets von Functions-Selections der Fremdkartei (Detail-Karteikarten)
        For Each selName As String In Me.FunctionSelNameManager.GetTempTableNames
            Dim dataTable As DataTable = DataGis.Table(selName).GetDataTable()
            If dataTable.IsNotNull Then AddDataTable(dataTable)
        Next
        ApplicationInfoDev.GetInfo.Debug.Write("END", "KarteiBL AddSelectionsToDataSet")
    End Sub

#End Region 'Data
End Class
End Namespace
