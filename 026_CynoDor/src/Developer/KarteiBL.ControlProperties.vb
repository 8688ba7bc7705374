' Exposes the IKarteiBl operations that plug-ins and the UI call on a file card. Most calls
' resolve a control's info by DbSpalte, id or trigger, then either read or write its value, or
' raise an event such as RefreshData, SetControlReadOnlyEvent, SetControlVisibleEvent or
' SetControlFocusEvent for the UI to carry out. Temp selection table names are built on demand
' from DialogLevel and DlgInfo.Id and registered in SelectionNameManager, so base tables and temp
' names can be mapped in both directions. Key changes and deletions cascade through tables found
' via Gcf.LinkBL; every table touched is collected in an ArrayList, and a Finally block commits
' all of them or rolls all of them back. Printing builds DataTables from temp selections, relabels
' column captions from control texts, and records temp names in _printTables so that
' PrintCloseData can close them afterwards.
Imports System.Collections.Generic
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Data.Access
Imports CynoDor.Developer.PlugIn
Imports CynoDor.Gis
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Shared.Error

Namespace Developer
Partial Public Class KarteiBL
    Implements IKarteiBl
#Region "IKarteiBL Members"

    ''' <summary>
    ''' Resolves the control by its DbSpalte; an unknown column yields Nothing, otherwise the result
    ''' is whatever GetDataValue produces for that control info.
    ''' </summary>
    Public Function GetControlValueByDbSpalte(ByVal dbSpalte As String) As String Implements IKarteiBl.GetControlValueByDbSpalte
        Dim ctlInfo As GcfControlInfo = GetControlInfoByDbSpalte(dbSpalte)
        If ctlInfo IsNot Nothing Then Return GetDataValue(ctlInfo)
        Return Nothing
    End Function

    ''' <summary>
    ''' Same pattern as the DbSpalte variant, but the control is resolved through Gcf.GetControlInfo
    ''' by its id.
    ''' </summary>
    Public Function GetControlValueById(ByVal ctrlId As Long) As String Implements IKarteiBl.GetControlValueById
        Dim ctlInfo As GcfControlInfo = Gcf.GetControlInfo(ctrlId)
        If ctlInfo IsNot Nothing Then Return GetDataValue(ctlInfo)
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the single-result GetControlInfoByTrigger, so if several controls share a trigger only
    ''' the one that lookup returns is read.
    ''' </summary>
    Public Function GetControlValueByTrigger(ByVal trigger As Integer) As String Implements IKarteiBl.GetControlValueByTrigger
        Dim ctlInfo As GcfControlInfo = GetControlInfoByTrigger(trigger)
        If ctlInfo IsNot Nothing Then Return GetDataValue(ctlInfo)
        Return Nothing
    End Function

    Public Function GetDialogLevel() As Integer Implements IKarteiBl.GetDialogLevel
        Return DialogLevel
    End Function

    Public Function GetDialogInfo() As IGcfDialogInfo Implements IKarteiBl.GetDialogInfo
        Return DlgInfo
    End Function

    Public Function GetApplicationInfo() As IGcfFApplicationInfo Implements IKarteiBl.GetApplicationInfo
        Return Gcf.GetApplicationInfo
    End Function

    ''' <summary>
    ''' exMsg is passed ByRef into SetDataValue so a message set there reaches the caller;
    ''' RefreshData is raised afterwards whether or not a message was set, and an unknown column
    ''' changes nothing and leaves exMsg as it was.
    ''' </summary>
    Public Sub SetControlValueByDBSpalte(ByVal dbSpalte As String, ByVal value As String, ByRef exMsg As String) Implements IKarteiBl.SetControlValueByDBSpalte
        Dim ctlInfo As GcfControlInfo = GetControlInfoByDbSpalte(dbSpalte)
        If ctlInfo IsNot Nothing Then
            SetDataValue(ctlInfo, value, exMsg)
            RaiseEvent RefreshData(ctlInfo.Id)
        End If
    End Sub

    ''' <summary>
    ''' Same as the DbSpalte variant, but the control is resolved by id; an unknown id raises no
    ''' RefreshData.
    ''' </summary>
    Public Sub SetControlValueById(ByVal ctrlId As Long, ByVal value As String, ByRef exMsg As String) Implements IKarteiBl.SetControlValueById
        Dim ctlInfo As GcfControlInfo = Gcf.GetControlInfo(ctrlId)
        If ctlInfo IsNot Nothing Then
            SetDataValue(ctlInfo, value, exMsg)
            RaiseEvent RefreshData(ctlInfo.Id)
        End If
    End Sub

    ''' <summary>
    ''' Resolves a single control by trigger; the read-only and visibility setters below switch
    ''' every control sharing the trigger instead.
    ''' </summary>
    Public Sub SetControlValueByTrigger(ByVal trigger As Integer, ByVal value As String, ByRef exMsg As String) Implements IKarteiBl.SetControlValueByTrigger
        Dim ctlInfo As GcfControlInfo = GetControlInfoByTrigger(trigger)
        If ctlInfo IsNot Nothing Then
            SetDataValue(ctlInfo, value, exMsg)
            RaiseEvent RefreshData(ctlInfo.Id)
        End If
    End Sub

    ''' <summary>
    ''' Raises the event only when a control with that DbSpalte exists.
    ''' </summary>
    Public Sub SetControlReadOnlyByDbSpalte(ByVal dbSpalte As String, ByVal value As Boolean) Implements IKarteiBl.SetControlReadOnlyByDbSpalte
        Dim ctlInfo As GcfControlInfo = GetControlInfoByDbSpalte(dbSpalte)
        If ctlInfo IsNot Nothing Then RaiseEvent SetControlReadOnlyEvent(ctlInfo.Id, value)
    End Sub

    ''' <summary>
    ''' The id goes straight to the event without checking that such a control exists, unlike the
    ''' DbSpalte and trigger variants.
    ''' </summary>
    Public Sub SetControlReadOnlyById(ByVal ctrlId As Long, ByVal value As Boolean) Implements IKarteiBl.SetControlReadOnlyById
        RaiseEvent SetControlReadOnlyEvent(ctrlId, value)
    End Sub

    ''' <summary>
    ''' GetControlInfosByTrigger returns every control sharing the trigger, and each one gets its
    ''' own event; when IsNull reports no array, no event is raised.
    ''' </summary>
    Public Sub SetControlReadOnlyByTrigger(ByVal trigger As Integer, ByVal value As Boolean) Implements IKarteiBl.SetControlReadOnlyByTrigger
        Dim ctlInfos() As GcfControlInfo = GetControlInfosByTrigger(trigger)
        If ctlInfos.IsNull Then Exit Sub
        For Each ctlInfo As GcfControlInfo In ctlInfos
            RaiseEvent SetControlReadOnlyEvent(ctlInfo.Id, value)
        Next
    End Sub

    ''' <summary>
    ''' Applies the flag to every control returned for the dialog id, one event per control, in
    ''' array order.
    ''' </summary>
    Public Sub SetControlReadOnlyByDialogId(ByVal dialogId As Integer, ByVal value As Boolean) Implements IKarteiBl.SetControlReadOnlyByDialogId
        Dim ctlInfos() As GcfControlInfo = GetControlInfosByDialogId(dialogId)
        If ctlInfos.IsNull Then Exit Sub
        For Each ctlInfo As GcfControlInfo In ctlInfos
            RaiseEvent SetControlReadOnlyEvent(ctlInfo.Id, value)
        Next
    End Sub

    ''' <summary>
    ''' Raises the visibility event only when a control with that DbSpalte exists.
    ''' </summary>
    Public Sub SetControlVisibleByDbSpalte(ByVal dbSpalte As String, ByVal visible As Boolean) Implements IKarteiBl.SetControlVisibleByDbSpalte
        Dim ctlInfo As GcfControlInfo = GetControlInfoByDbSpalte(dbSpalte)
        If ctlInfo IsNot Nothing Then RaiseEvent SetControlVisibleEvent(ctlInfo.Id, visible)
    End Sub

    Public Sub SetControlVisibleById(ByVal ctrlId As Long, ByVal visible As Boolean) Implements IKarteiBl.SetControlVisibleById
        RaiseEvent SetControlVisibleEvent(ctrlId, visible)
    End Sub

    ''' <summary>
    ''' Like the read-only variant, this switches every control that shares the trigger, not just
    ''' the first.
    ''' </summary>
    Public Sub SetControlVisibleByTrigger(ByVal trigger As Integer, ByVal visible As Boolean) Implements IKarteiBl.SetControlVisibleByTrigger
        Dim ctlInfos() As GcfControlInfo = GetControlInfosByTrigger(trigger)
        If ctlInfos.IsNull Then Exit Sub
        For Each ctlInfo As GcfControlInfo In ctlInfos
            RaiseEvent SetControlVisibleEvent(ctlInfo.Id, visible)
        Next
    End Sub

    ''' <summary>
    ''' Passes the replace flag on unchanged; how it combines value with the existing title is left
    ''' to the event handler.
    ''' </summary>
    Public Sub SetDialogTitleByDialogId(ByVal dialogId As Integer, ByVal value As String, ByVal replace As Boolean) Implements IKarteiBl.SetDialogTitleByDialogId
        RaiseEvent SetDialogTitle(dialogId, value, replace)
    End Sub

    ''' <summary>
    ''' The DataTableCollection indexer returns Nothing for a name not present in KarteiDataSet, so
    ''' callers must expect Nothing.
    ''' </summary>
    Public Function GetBackgroundDataTable(ByVal tableName As String) As System.Data.DataTable Implements IKarteiBl.GetBackgroundDataTable
        Return KarteiDataSet.Tables(tableName)
    End Function

    Public Sub SetControlFocusByDbSpalte(ByVal dbSpalte As String) Implements IKarteiBl.SetControlFocusByDbSpalte
        Dim ctlInfo As GcfControlInfo = GetControlInfoByDbSpalte(dbSpalte)
        If ctlInfo IsNot Nothing Then RaiseEvent SetControlFocusEvent(ctlInfo.Id)
    End Sub

    Public Sub SetControlFocusById(ByVal ctrlId As Long) Implements IKarteiBl.SetControlFocusById
        RaiseEvent SetControlFocusEvent(ctrlId)
    End Sub

    ''' <summary>
    ''' Focuses only the single control returned by GetControlInfoByTrigger.
    ''' </summary>
    Public Sub SetControlFocusByTrigger(ByVal trigger As Integer) Implements IKarteiBl.SetControlFocusByTrigger
        Dim ctlInfo As GcfControlInfo = GetControlInfoByTrigger(trigger)
        If ctlInfo IsNot Nothing Then RaiseEvent SetControlFocusEvent(ctlInfo.Id)
    End Sub

    Public Sub SetControlRefreshByDbSpalte(ByVal dbSpalte As String) Implements IKarteiBl.SetControlRefreshByDbSpalte
        Dim ctlInfo As GcfControlInfo = GetControlInfoByDbSpalte(dbSpalte)
        If ctlInfo IsNot Nothing Then RaiseEvent RefreshData(ctlInfo.Id)
    End Sub

    ''' <summary>
    ''' CInt narrows the Long id to Integer and throws OverflowException for ids outside the Int32
    ''' range.
    ''' </summary>
    Public Sub SetControlRefreshById(ByVal ctrlId As Long) Implements IKarteiBl.SetControlRefreshById
        RaiseEvent RefreshData(CInt(ctrlId))
    End Sub

    Public Sub SetControlRefreshByTrigger(ByVal trigger As Integer) Implements IKarteiBl.SetControlRefreshByTrigger
        Dim ctlInfo As GcfControlInfo = GetControlInfoByTrigger(trigger)
        If ctlInfo IsNot Nothing Then RaiseEvent RefreshData(ctlInfo.Id)
    End Sub

    ''' <summary>
    ''' Rather than a dedicated refresh event, re-raises DataPositionChanged with the unchanged
    ''' DataPosition, so its handlers run as though the position had moved.
    ''' </summary>
    Public Sub DialogRefresh() Implements IKarteiBl.DialogRefresh
        RaiseEvent DataPositionChanged(DataPosition)
    End Sub

    ''' <summary>
    ''' Any exception from the plug-in is written to the protocol and not rethrown, so a caller
    ''' cannot tell a failed function from a successful one.
    ''' </summary>
    Public Sub ExecutePlugInFunction(ByVal functionName As String) Implements IKarteiBl.ExecutePlugInFunction
        Try
            KarteiPlugInFactory.ExecutePlugInFunction(functionName)
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Protocol.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only controls of type TabBoxPage with a nonzero parent raise the event, with the parent id
    ''' first and the page id second; anything else is silently ignored.
    ''' </summary>
    Public Sub AlterTabBoxPageTitle(ByVal ctlInfoTbp As GcfControlInfo, ByVal text As String)
        Dim ctrlId As Long = ctlInfoTbp.Id
        Dim parentCtrlId As Long = ctlInfoTbp.ParentControlId
        If ctlInfoTbp.Typ = "TabBoxPage" AndAlso parentCtrlId <> 0 Then
            RaiseEvent AlterTabBoxPageTitleEvent(parentCtrlId, ctrlId, text)
        End If
    End Sub

#End Region

#Region "SelektionsTabellenNamen vergeben"

    ''' <summary>
    ''' These cached names start as Nothing and are set on first request; after that they stay fixed
    ''' for the instance, so each one is registered in SelectionNameManager only once.
    ''' </summary>
    Private idSelectionNameMain As String
    Private idSelectionNameCurrent As String
    Private idSelectionNameGrafik As String
    Private idSelNameCurrentGrafik As String
    ''' <summary>
    ''' Holds only a prefix ending in an underscore; GetSelectionNameControl appends the control id
    ''' on each call.
    ''' </summary>
    Private idSelectionNameCtl As String

    ''' <summary>
    ''' Example: DialogLevel 2 and DlgInfo.Id 15 give "tmpKartei_2_15", registered against
    ''' DlgInfo.Tabelle so that GetBaseTableNameFromSelectionName can map it back.
    ''' </summary>
    Public Function GetSelectionNameMain() As String Implements IKarteiBl.GetSelectionNameMain
        If idSelectionNameMain Is Nothing Then
            idSelectionNameMain = String.Format("tmpKartei_{0}_{1}", DialogLevel.ToString, DlgInfo.Id)
            SelectionNameManager.Add(idSelectionNameMain, DlgInfo.Tabelle)
        End If
        Return idSelectionNameMain
    End Function

    ''' <summary>
    ''' Same scheme with the prefix tmpKarteiAkt_; DeleteLinkedData and DeleteLinkedDataLoop use
    ''' this name as the current-row selection of the file card.
    ''' </summary>
    Public Function GetSelectionNameCurrent() As String Implements IKarteiBl.GetSelectionNameCurrent
        If idSelectionNameCurrent Is Nothing Then
            idSelectionNameCurrent = String.Format("tmpKarteiAkt_{0}_{1}", DialogLevel.ToString, DlgInfo.Id)
            SelectionNameManager.Add(idSelectionNameCurrent, DlgInfo.Tabelle)
        End If
        Return idSelectionNameCurrent
    End Function

    ''' <summary>
    ''' Registered against DlgInfo.Grafiktabelle instead of DlgInfo.Tabelle, so the reverse lookup
    ''' yields the graphic table.
    ''' </summary>
    Public Function GetSelectionNameGrafik() As String Implements IKarteiBl.GetSelectionNameGrafik
        If idSelectionNameGrafik Is Nothing Then
            idSelectionNameGrafik = String.Format("tmpKarteiGr_{0}_{1}", DialogLevel.ToString, DlgInfo.Id)
            SelectionNameManager.Add(idSelectionNameGrafik, DlgInfo.Grafiktabelle)
        End If
        Return idSelectionNameGrafik
    End Function

    ''' <summary>
    ''' Same scheme with the prefix tmpKarteiAktGr_, also mapped to DlgInfo.Grafiktabelle.
    ''' </summary>
    Public Function GetSelectionNameCurrentGrafik() As String Implements IKarteiBl.GetSelectionNameCurrentGrafik
        If idSelNameCurrentGrafik Is Nothing Then
            idSelNameCurrentGrafik = String.Format("tmpKarteiAktGr_{0}_{1}", DialogLevel.ToString, DlgInfo.Id)
            SelectionNameManager.Add(idSelNameCurrentGrafik, DlgInfo.Grafiktabelle)
        End If
        Return idSelNameCurrentGrafik
    End Function

    ''' <summary>
    ''' An unknown id yields Nothing and registers nothing; otherwise the IGcfControlInfo overload
    ''' builds and registers the name.
    ''' </summary>
    Public Function GetSelectionNameControl(ByVal ctrlId As Long) As String Implements IKarteiBl.GetSelectionNameControl
        Dim ctlInfo As GcfControlInfo = Gcf.GetControlInfo(ctrlId)
        If ctlInfo IsNot Nothing Then
            Return GetSelectionNameControl(ctlInfo)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Unlike the other name getters, this one registers the name on every call, not only the
    ''' first. Example: DialogLevel 1, DlgInfo.Id 7 and control id 42 give "tmpKarteiCtl_1_7_42".
    ''' </summary>
    Public Function GetSelectionNameControl(ByVal ctlInfo As IGcfControlInfo) As String Implements IKarteiBl.GetSelectionNameControl
        Dim baseTableName As String = Nothing
        If idSelectionNameCtl Is Nothing Then
            idSelectionNameCtl = String.Format("tmpKarteiCtl_{0}_{1}_", DialogLevel, DlgInfo.Id)
        End If
        Dim selName As String = idSelectionNameCtl & ctlInfo.Id.ToString
        Dim f_value As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.funktionItem02)
        ' When funktionItem02 holds a value, it must parse as an integer for CInt, and
        ' GetLinkInfos must return at least one entry; the base table is NachTab of the last link,
        ' the table at the far end of the chain.
        If f_value <> "" Then
            Dim lngbs = CInt(f_value)
            Dim linkInfos() As ILink.LinkInfo = Gcf.LinkBL.GetLinkInfos(lngbs, DlgInfo.Tabelle)
            Dim lastIndex As Integer = linkInfos.Length - 1
            baseTableName = linkInfos(lastIndex).NachTab
        End If
        ' With an empty function value, baseTableName stays Nothing and the name is registered
        ' against Nothing.
        SelectionNameManager.Add(selName, baseTableName)
        Return selName
    End Function

    Public Function GetSelectionNameFromBaseTable(ByVal baseTableName As String) As String Implements IKarteiBl.GetSelectionNameFromBaseTable
        ' This is the reverse of the registration above: a base table name is looked up to get its
        ' temp selection name.
        Return SelectionNameManager.GetTempTableName(baseTableName)
    End Function

    Public Function GetBaseTableNameFromSelectionName(ByVal selName As String) As String Implements IKarteiBl.GetBaseTableNameFromSelectionName
        ' This maps a temp selection name back to the base table name it was registered with.
        Return SelectionNameManager.GetBaseTableName(selName)
    End Function

#End Region

#Region "Karteidaten speichern"

    ' Änderungen von Gemarkungsnummer, Flurnummer, Flurstücksnumer in aktuellen Flurstück wägen auch
    ' in den Grafiktabellen mit. Dies ist KEIN Link, daher muss es überall und von Hand
    ' als Kaskade implementiert werden, dh. in UpdateKeyColumnsMain()
    ' allerdings wird die Akt-Tabelle in der UI mit den Daten der Kartei beschrieben und
    ' nicht in der DAL!
    Private Sub UpdateLinkedKeys()
        ' --------------------------------------------------------------------------------
        ' Vorsicht:
        ' Update-Struktur (updInfo) VOR und NACH Aufruf von UpdateKeyColumnsLoop
        ' muss IMMER unterschiedliche KeyValue's (alt und neu) enthalten (!!!)
        ' optimiert: 04.07.2011
        ' --------------------------------------------------------------------------------
        Dim updInfo As UpdateKeyColumnsStructure
        ' arrTablesToCommit collects every table UpdateKeyColumnsMain changed; the Finally block
        ' commits them all only if doCommit was reached, and otherwise rolls them all back.
        Dim arrTablesToCommit As New ArrayList
        Dim doCommit As Boolean = False
        ' Only row 0 of the main table is examined, and it must hold both Original and Current
        ' versions, meaning an existing row that was modified; an added row lacks Original and a
        ' deleted row lacks Current, so neither cascades.
        Dim dt As System.Data.DataTable = GetMainDataTable()
        If dt.DataTableHasChanges Then
            If dt.Rows(0).HasVersion(System.Data.DataRowVersion.Original) AndAlso
                    dt.Rows(0).HasVersion(System.Data.DataRowVersion.Current) Then
                ' vorbereiten des updInfo;
                ' bei Beachtung der obigen Note ist es dann anschliessend nur ein MEMBER zu aendern.
                updInfo.TabName = DlgInfo.Tabelle
                updInfo.KeyCol = DlgInfo.Schluesselspalte
                ' Without a key column configured for the dialog, there is nothing to cascade.
                If updInfo.KeyCol = "" Then Exit Sub ' Kein Dialogschlüssel gesetzt!
                ' CStr of a DBNull key value throws InvalidCastException, so the key column must
                ' hold a value in both versions.
                updInfo.OldKeyValue = CStr(dt.Rows(0)(updInfo.KeyCol, System.Data.DataRowVersion.Original))
                updInfo.NewKeyValue = CStr(dt.Rows(0)(updInfo.KeyCol, System.Data.DataRowVersion.Current))
            Else
                Exit Sub
            End If
        Else
            Exit Sub
        End If

        Dim prm As String

        ' An unchanged key leaves through Exit Try; the Finally block still runs, but
        ' arrTablesToCommit is empty at that point, so nothing is committed or rolled back.
        Try
            ' Falls keine Änderung erfolgt ist, Update unterdrücken
            ' ---------------------------------------------------------------------------------
            ' die Attribute NewKeyValue und OldKeyValue müssen bekannt seien
            If updInfo.OldKeyValue = updInfo.NewKeyValue Then Exit Try
            ' ---
            ' Verhindere Key-Verletzung (duplicated primary key)
            prm = CheckPrimaryKey(updInfo.TabName, updInfo.KeyCol, updInfo.NewKeyValue)
            ' A non-Nothing message from CheckPrimaryKey aborts before any table is touched, and
            ' doCommit stays False.
            If prm IsNot Nothing Then Throw New WarningException(prm)
            ' If the cascade throws, doCommit stays False, so the Finally block rolls back every
            ' table added so far and the exception then propagates.
            UpdateKeyColumnsLoop(updInfo, arrTablesToCommit)
            doCommit = True ' nur wenn kein Fehler aufgetreten ist
        Finally
            ' Example: changing key 100 to 101 touches tables A and B; both are committed only if
            ' the whole cascade returned normally, otherwise both are rolled back.
            For Each tabName As String In arrTablesToCommit
                If doCommit Then
                    DataGis.Table(tabName).Commit()
                Else
                    DataGis.Table(tabName).Rollback()
                End If
            Next
        End Try
    End Sub

    ''' <summary>
    ''' updInfo is a value-type structure passed ByVal, so overwriting TabName and KeyCol here
    ''' changes only this call's copy; OldKeyValue and NewKeyValue ride along unchanged through
    ''' every level of recursion.
    ''' </summary>
    Private Sub UpdateKeyColumnsLoop(ByVal updInfo As UpdateKeyColumnsStructure, ByVal arrTablesToCommit As ArrayList)
        ' Auslesen und Update der mit KeyCol der TabName verlinkten Tabellen
        Dim p_tabName As String = updInfo.TabName
        ' p_tabName keeps the starting table, because updInfo.TabName is overwritten for each
        ' linked table in the loop.
        Dim baseTableName As String
        Dim l_dialogInfo As GcfDialogInfo
        Dim linkInfos() As ILink.LinkInfo
        ' ----------------------------------------------------------------------------------------
        ' 1.Tabelle : SQL-Link (Verbindung = 0)
        '             TabelleA.KeyCol = TabelleB.KeyCol
        ' ----------------------------------------------------------------------------------------
        ' Hinweis: Extendedverbindungen werden nicht in die Kaskade einbezogen!
        ' ----------------------------------------------------------------------------------------

        For Each baseTableName In Gcf.LinkBL.GetLinkedTables(p_tabName, updInfo.KeyCol)
            ' Only the first LinkInfo of the pair is examined; per the comments, these links are
            ' single entries, not extended links.
            linkInfos = Gcf.LinkBL.GetLinkInfos(p_tabName, baseTableName)
            ' Only SQL connections whose LinkTyp does not contain FileCardMap (checked with
            ' ContainsIC) are cascaded; every other link is skipped.
            If linkInfos(0).Verbindung = ILink.LinkVerbindung.SQL AndAlso Not linkInfos(0).LinkTyp.ContainsIC(ILink.LinkTyp.FileCardMap.ToString) Then
                ' ok, SQL-Link; jetzt in Tabelle 2 gehen ..
                ' linkInfos.Length = 1, also nur ein Link zwischen 2 Tabellen (kein Extendedlink)
                If Not arrTablesToCommit.Contains(linkInfos(0).NachTab) Then
                    ' Tabellen nur einmal bearbeiten, eine Tabelle kann über mehrere Tabellen verlinkt sein
                    updInfo.TabName = linkInfos(0).NachTab
                    ' The target table and its key column become the update target; the old and
                    ' new key values stay the same.
                    updInfo.KeyCol = linkInfos(0).NachTabKey
                    ' UpdateKeyColumnsMain adds the target to arrTablesToCommit when it finds
                    ' matching rows, and the Contains check above then skips that table if another
                    ' link reaches it again.
                    UpdateKeyColumnsMain(updInfo, arrTablesToCommit)

                    ' Versuch: Primärschlüssel mit BaseTable wieder herstellen
                    ' eigentlich kein nötig
                    ' wird vermutlich benötigt für Schlüsselfelder denen kein Linkname zugewiesen werden kann
                    l_dialogInfo = Gcf.GetDialogInfo(baseTableName)
                    ' If the table has its own dialog, the cascade recurses with TabName still set
                    ' to NachTab and KeyCol set to that dialog's Schluesselspalte; an empty key
                    ' column stops the recursion.
                    If l_dialogInfo IsNot Nothing Then
                        updInfo.KeyCol = l_dialogInfo.Schluesselspalte
                        If updInfo.KeyCol <> "" Then UpdateKeyColumnsLoop(updInfo, arrTablesToCommit)
                    End If
                End If
            End If
        Next baseTableName
    End Sub

    Private Sub UpdateKeyColumnsMain(ByVal updInfo As UpdateKeyColumnsStructure, ByVal arrTablesToCommit As ArrayList)

        ' A read-only table aborts the whole cascade with a WarningException built from WRN_0012,
        ' which the caller turns into a rollback.
        If DataGis.Table(updInfo.TabName).ReadOnly Then
            Throw New WarningException(String.Format(CynoDor.Resources.Resources.WRN_0012, updInfo.TabName))
        End If

        ' Opens the temp table tmpUpdateKeyCol over rows whose KeyCol equals OldKeyValue; Nothing
        ' means there is nothing to update, and the table is not registered for commit.
        Dim dataTable As IGisData.ITable = DataGis.CreateTempTable(updInfo.TabName, "tmpUpdateKeyCol",
                                                          updInfo.KeyCol, updInfo.OldKeyValue, True)
        If dataTable IsNot Nothing Then
            ' The table is registered before the update runs, so a failing update is still rolled
            ' back by the caller's Finally block.
            arrTablesToCommit.Add(updInfo.TabName)
            Try
                dataTable.Column(updInfo.KeyCol).UpdateWithValue(updInfo.NewKeyValue)
            Finally
                ' The temp table is closed even if the update throws; every call reuses the name
                ' tmpUpdateKeyCol.
                dataTable.Close()
            End Try

            Dim selName As String = SelectionNameManager.GetTempTableName(updInfo.TabName)
            ' The in-memory copy is adjusted only when a selection name is registered for this
            ' base table.
            If selName Is Nothing Then Return
            Dim dataTableKarteiDs As System.Data.DataTable = KarteiDataSet.Tables(selName)
            ' Only rows in the Added state are rewritten in KarteiDataSet. Example: a new detail
            ' row still holding the old key 100 gets 101, so it carries the same key as the
            ' updated database rows.
            Dim dataView As New DataView(dataTableKarteiDs) With {.RowStateFilter = DataViewRowState.Added}
            For Each drv As DataRowView In dataView
                If (drv(updInfo.KeyCol).ToString = updInfo.OldKeyValue) Then drv(updInfo.KeyCol) = updInfo.NewKeyValue
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns False unless row 0 of the main table has changes and no Current version, which means
    ''' the row has been deleted.
    ''' </summary>
    Private Function DeleteLinkedData() As Boolean
        ' das zur gerade editierenden Karteikarte gehörige KeyCol Attribut lesen
        ' Wurde Primary-Key geändert, muss die Kaskade extra durchlaufen werden
        ' hier wird das gleich mit erledigt (PrimaryKey muss bekannt sein) !!
        ' -------------------------------------------------------------------------------------------
        ' Beim Löschen zuerst die hinteren Tabellen und dann die Vorderen Tabellen löschen!!
        ' -------------------------------------------------------------------------------------------
        Dim dataTable As System.Data.DataTable = GetMainDataTable()
        If dataTable.DataTableHasChanges Then
            If dataTable.Rows(0).HasVersion(System.Data.DataRowVersion.Current) Then Return False
        Else
            Return False
        End If
        Dim success As Boolean
        Try
            ' The cascade starts from the dialog table, uses the current-row selection as its
            ' source, and passes fromFileCard True.
            success = DeleteLinkedDataMain(DlgInfo.Tabelle, GetSelectionNameCurrent, True)
        Finally
            ' On failure, including an exception escaping the cascade, RejectChanges restores row
            ' 0 so the deletion is undone in memory; the exception still propagates afterwards.
            If success = False Then dataTable.Rows(0).RejectChanges()
        End Try
        Return success
    End Function

    Public Function DeleteLinkedDataMain(ByVal baseTableName As String, ByVal selTablename As String,
                                         ByVal fromFileCard As Boolean) As Boolean _
        Implements IKarteiBl.DeleteLinkedDataMain
        ' löschen der Datenzeilen in verlinkten Tabellen, die mit der Baumtabelle verbunden sind,
        ' funktioniert auch in Mehrebenen und für einen Rekord in einem Suchergebnis,
        ' denn der Datenrichter kaskadiert nur über die aktuelle Kartei-Zeile und nicht über alle Werte
        ' der SelektionsTabelle
        '
        ' tmpDelete... bei Löschen in Karteikarte
        ' tmpDeleteKV bei Löschen von Untertabellen beim Löschen in einem höheren Level
        Dim arrTablesToCommit As New ArrayList
        ' success becomes True only after the loop returns normally, so any exception leaves it
        ' False and every table is rolled back.
        Dim success As Boolean
        Try
            ' The counter starts at 0 and DeleteLinkedDataLoop increments it at entry, so the
            ' outermost level is 1.
            DeleteLinkedDataLoop(baseTableName, selTablename, arrTablesToCommit, 0, fromFileCard)
            success = True
        Finally
            For Each tabName As String In arrTablesToCommit
                If success Then
                    DataGis.Table(tabName).Commit()
                Else
                    DataGis.Table(tabName).Rollback()
                End If
            Next
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Runs depth-first: each depth gets its own temp name, tmpDelete1 at level 1, tmpDelete2 at
    ''' level 2 and so on, so a nested level never overwrites the caller's open selection.
    ''' </summary>
    Private Sub DeleteLinkedDataLoop(ByVal vonTabName As String,
        ByVal vonTabTmpName As String, ByVal arrTablesToCommit As ArrayList, ByVal loopCounter As Integer,
        ByVal fromFileCard As Boolean)

        loopCounter += 1
        Dim bisTabNameTmp As String = String.Format("tmpDelete{0}", loopCounter)
        ' verlinkte bzw. Einzel-Tabellen im Baum auslesen und Löschliste generieren
        ' Alle Zeilen, die zur Löschung anstehen anhand der Konstellationen Link und
        ' aktuellem VonTabellen-Datensatz ermitteln.

        ' ------------------------
        ' Kartei loops
        '   Flurstueckskartei
        '     Flurstueckstabelle_1 = Flurstueckstabelle_0
        '     Flurstueckstabelle_1 = Eigentumstabelle_0
        '     Flurstueckstabelle_1 = Namensverzeichnis_0
        '     Flurstueckstabelle_1 = Antrag_0
        '   Antragskartei
        '     Antragstabelle_1 = Antragstabelle_0
        '     Antragstabelle_1 = Erwerbstabelle_0
        '     Flurstueckstabelle_1 = Antrag_0
        ' -------------------------------------------------------------------------------------------
        Dim i As Integer
        ' For each table linked forward from vonTabName, every link chain between the two tables
        ' is handled separately.
        Dim arrBisTabNames = Gcf.LinkBL.GetForwardLinkedTables(vonTabName)
        Dim bisTabName As String
        Dim linkInfosList As List(Of ILink.LinkInfo())
        For Each bisTabName In arrBisTabNames
            linkInfosList = Gcf.LinkBL.GetLinkInfosList(vonTabName, bisTabName)
            For i = 0 To linkInfosList.Count - 1
                Dim li() As ILink.LinkInfo = linkInfosList(i)
                ' A link whose first entry has KeineLoeschWeitergabe set is skipped, so the
                ' deletion does not pass through it.
                If li(0).KeineLoeschWeitergabe Then Continue For 'LöschWeitergabe soll nicht gehen
                ' A read-only target throws before anything is deleted in it, and
                ' DeleteLinkedDataMain then rolls back all tables collected so far.
                If DataGis.Table(bisTabName).ReadOnly Then
                    Throw New WarningException(String.Format(CynoDor.Resources.Resources.WRN_0012, bisTabName))
                End If
                ' The temp table holds the rows of bisTabName that are linked through li to the
                ' rows in vonTabTmpName; Nothing means no such rows, and the chain is skipped.
                If DataGis.CreateTempTable(vonTabTmpName, bisTabNameTmp, li) Is Nothing Then Continue For
                ' Vorsicht : es können relative und absolute Links gemischt sein, die Verbindung muss
                ' auch bei Mehrfachverbindungen gleich bleiben (testcase: Auswertedatei Bilanzkartei)
                DeleteLinkedDataLoop(bisTabName, bisTabNameTmp, arrTablesToCommit, loopCounter, fromFileCard)
                ' Full the array for commit and order the tables backwards
                arrTablesToCommit.Add(bisTabName)
                ' The recursion above runs before this table's rows are archived and deleted, so
                ' the deepest tables are emptied first and arrTablesToCommit lists them deepest
                ' first. Example: for A→B→C, C is handled first, then B, and A last at level 1.
                ArchiveAllDeletedRows(bisTabNameTmp, bisTabName)
                ' After archiving, the temp rows are deleted and the temp table is closed before
                ' the next chain at this depth reuses the same name.
                DataGis.Table(bisTabNameTmp).DeleteAllRows()
                DataGis.Table(bisTabNameTmp).Close()
            Next
        Next
        ' Only the outermost call deletes rows of the starting table itself, after all its
        ' dependents, and adds it last to arrTablesToCommit.
        If loopCounter = 1 Then
            'wird auch in arrTablesToCommit eingetragen für rollback
            arrTablesToCommit.Add(vonTabName)
            ' From a file card, the rows deleted come from the current-row selection; otherwise
            ' they come from vonTabTmpName, which the caller supplied.
            If fromFileCard Then
                ' Kartelöschung; Stufe 1, vonTabName wird aus Karte gelöscht, ok......
                ArchiveAllDeletedRows(GetSelectionNameCurrent(), vonTabName)
                DataGis.Table(GetSelectionNameCurrent()).DeleteAllRows()
            Else
                ' befahren des Baumes; Stufe 1, ok.....
                ' || kaskadendelete; Stufe 1, Warum Currenttabelle bearbeiten????
                ArchiveAllDeletedRows(vonTabTmpName, vonTabName)
                DataGis.Table(vonTabTmpName).DeleteAllRows()
            End If
        End If
    End Sub

    Private Sub ArchiveAllDeletedRows(ByVal selname As String, ByVal baseTblName As String)
        ' vor dem Löschen den Link auflösen und die zu löschende Zeile archivieren
        Dim dataTable As System.Data.DataTable
        Dim dataView As DataView
        ' Does nothing unless HasHistory is set; the rows are then deleted without being archived.
        If HasHistory Then
            ' avoid to archive the row twice by adding Basetable to the cache of the dataview
            dataTable = DataGis.Table(selname).GetDataTable
            ' The DataTable is renamed to the base table name before each row goes to
            ' HistoryBL.ArchiveDeletedRow, so the archive sees the base table rather than the temp
            ' name.
            dataTable.TableName = baseTblName
            dataView = New DataView(dataTable)
            For Each drv As DataRowView In dataView
                HistoryBL.ArchiveDeletedRow(drv)
            Next
        End If
    End Sub

#End Region

#Region "Drucken"

    Public Sub PrintCloseData() Implements IKarteiBl.PrintCloseData
        ' Requires a prior PrintData call, because _printTables is only created there; before
        ' that, the loop would run over Nothing.
        For Each tmpTableName As String In _printTables
            DataGis.Table(tmpTableName).Close()
        Next
    End Sub

    Public Function PrintData(ByVal all As Boolean) As System.Data.DataTable Implements IKarteiBl.PrintData
        Dim baseTableInfo As New BrowseTable("", DlgInfo.Tabelle)
        Dim field As String = Nothing

        ' A new list is created on each call, so temp names from an earlier PrintData that
        ' PrintCloseData never closed are no longer tracked.
        _printTables = New ArrayList
        CreateMainBrowseTable("Drucken", all, field)
        ' After CreateMainBrowseTable runs in "Drucken" mode with the all flag, the DataTable
        ' behind baseTableInfo.SelName is read and renamed to the base table name.
        Dim dataTable As System.Data.DataTable = DataGis.Table(baseTableInfo.SelName).GetDataTable
        dataTable.TableName = baseTableInfo.BaseName
        _printTables.Add(baseTableInfo.SelName)
        ' Columns are pruned first, so only the remaining columns receive captions from the
        ' dialog's controls and the value checks.
        RemoveNonPrintableColumnsFromDataTable(dataTable)
        PrintChangeColCaption(DlgInfo, dataTable)
        PrintCheckValues(DlgInfo, dataTable)
        Return dataTable
    End Function

    Public Sub PrintSubDataSet(ByVal sourceSelname As String, ByVal row As DataRow,
        ByRef ds As List(Of PrintInfo), ByVal rowIndex As Integer, ByRef hideTables As List(Of String))
        ' erzeugt alle weiteren DataTables (siehe Akte-Drucken)
        hideTables = Gcf.GetMetaRelationenTablesByKeyValue(GcfMetaRelationenInfo.Keys.Hide, True)
        ' A fresh SelectionManager collects the temp tables that PrintCreateTempTable creates for
        ' this row, kept apart from the dialog's own SelectionNameManager.
        Dim sm As New SelectionManager
        PrintCreateTempTable(sourceSelname, row, sm, rowIndex)

        Dim temptableNames = sm.GetTempTableNames
        ' The names are sorted, so ds is filled in temp-name order rather than creation order.
        temptableNames.Sort()
        For Each tempTableName As String In temptableNames
            Dim dataTable As System.Data.DataTable = DataGis.Table(tempTableName).GetDataTable
            ' Missing or empty tables add no PrintInfo; the rest are renamed to their base table
            ' name so that Gcf.GetDialogInfo can find them by name.
            If dataTable IsNot Nothing AndAlso dataTable.Rows.Count > 0 Then
                dataTable.TableName = sm.GetBaseTableName(tempTableName)
                RemoveNonPrintableColumnsFromDataTable(dataTable)

                ' Beschreibung der Kopfdaten, die von unten verlinkt sind und
                ' aufgeklickt wurden, vor die Tabelle drucken
                Dim tableDlgInfo = Gcf.GetDialogInfo(dataTable.TableName)
                ' Captions and value checks are applied only when the base table has a dialog of
                ' its own.
                If tableDlgInfo IsNot Nothing Then
                    PrintChangeColCaption(tableDlgInfo, dataTable)
                    PrintCheckValues(tableDlgInfo, dataTable)
                End If
                Dim ri As New PrintInfo
                ri.SourceSelName = tempTableName
                ri.DataTbl = dataTable
                ds.Add(ri)
            End If
        Next
    End Sub

    Private Sub PrintChangeColCaption(ByVal pDlgInfo As IGcfDialogInfo, ByVal dt As System.Data.DataTable)
        ' The controls are fetched for the dialog id with 0L as the second argument, then passed
        ' to the caption overload.
        Dim idCtlInfos() As GcfControlInfo = Gcf.GetControlInfos(pDlgInfo.Id, 0L)
        PrintChangeColCaption(idCtlInfos, dt)
    End Sub

    ''' <summary>
    ''' For each non-Label control, the caption is Text1, or Text2 if Text1 is empty, and the column
    ''' is DbSpalte, or "tmpFktValue" plus the Id if DbSpalte is empty. Example: control 12 with no
    ''' DbSpalte and Text1 "Area" captions column tmpFktValue12 as "Area".
    ''' </summary>
    Private Sub PrintChangeColCaption(ByVal ctrlInfos As IEnumerable(Of GcfControlInfo), ByVal dt As System.Data.DataTable)
        If ctrlInfos Is Nothing Then Exit Sub
        For Each ctlInfo As GcfControlInfo In ctrlInfos
            If ctlInfo.Typ = "Label" Then Continue For
            Dim captionControl As String = ctlInfo.Text1
            If captionControl = "" Then captionControl = ctlInfo.Text2
            Dim dbColumn As String = ctlInfo.DbSpalte
            If dbColumn = "" Then dbColumn = "tmpFktValue" & ctlInfo.Id
            If captionControl = "" Then Continue For
            ' Controls without any text are skipped before this point, and a column missing from
            ' the table is ignored.
            Dim col As System.Data.DataColumn = dt.Columns(dbColumn)
            If col IsNot Nothing AndAlso col.Caption <> captionControl Then
                col.Caption = captionControl & "_"
                col.Caption = captionControl
            End If
        Next
    End Sub

#End Region

End Class
End Namespace
