' Loads and navigates the records behind a card dialog of KarteiBL and builds the temporary
' selection tables that feed its controls. InitData copies the GIS selection, or an existing
' sub-dialog selection, into the main selection table and then fetches record 0. Each fetch saves
' pending changes, clamps the position, and rebuilds the one-row current-record table. It then
' rebuilds the control and function selections, runs update functions, writes the access log and
' refills KarteiDataSet, raising events between these steps. DlgInfo, DataGis, the two selection
' name managers, KarteiDataSet and the data position are shared by all of these steps.
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports ITable = CynoDor.Contracts.Gis.IGisData.ITable
Imports IColumn = CynoDor.Contracts.Gis.IGisData.ITable.IColumn

Imports CynoDor.Contracts.Data.Tables
Imports LinkInfo = CynoDor.Contracts.Data.Tables.ILink.LinkInfo
Imports LinkVerbindung = CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung
Imports CynoDor.Objektgestaltung
Imports CynoDor.Project.Management.Shared

Imports CynoDor.Shared
Imports CynoDor.Shared.Error
Imports CynoDor.Project.ManagementData.Config

Partial Public Class KarteiBL
       Implements IKarteiBl

	''' <summary>
	''' Checks if PrimaryKey field is set. If not, tries to find this value in Selection.
	''' </summary>
	''' <returns>Returns PrimaryKey</returns>
	''' <remarks></remarks>
	Private Function CheckPrimaryKey(ByVal subSelExists As Boolean) As String
		' Read-only dialogs and missing dialog info return an empty column name, so no duplicate
		' check is made.
		If IsReadOnly OrElse Not DlgInfo.IsNotNull Then
			Return ""
		End If

           Dim primaryKeyCol As String = DlgInfo.Schluesselspalte
		If primaryKeyCol = "" Then
			Return ""
		End If

		Dim selName As String
		' Without a sub-dialog selection the main GIS selection is inspected, otherwise
		' TmpSubdlgSelection.
		If Not subSelExists Then
			selName = DataGis.Selection.Name
		Else
			selName = TmpSubdlgSelection
		End If
		Dim maintbl = DataGis.Table(selName)		'tmpKartei
		Dim primaryKeys As List(Of CynoDor.Contracts.Gis.IGisData.ITable.IColumn) = maintbl.PrimaryKeyColumns

		' If the selection table itself declares the configured column as a primary key column,
		' the name is returned at once and no duplicate count is queried.
		If primaryKeys.IsNotNull AndAlso primaryKeys.Any(Function(x) x.Name = primaryKeyCol) Then
			Return primaryKeyCol 			'aktuelle Tabelle hat Primary key relevant für GCF
		End If
			' Only the first row's value is checked; "0" and an empty string count as no value and
			' skip the database query.
			Dim primaryKeyValue As String = ObjectExtensions.ConvertToString(maintbl.GetRawValue(primaryKeyCol, 0))
           If primaryKeyValue <> "0" AndAlso primaryKeyValue <> "" Then
               Dim tbl = DataGis.Table(DlgInfo.Tabelle)
               Dim sql As String = String.Empty
               Dim retPrimaryKeyValue As String

               ' The count runs against the dialog table, not the selection. NOKIS tables use
               ' UserTableName and the plain column name. Types from GeoConsult to GIS4W use the
               ' SQL names, and the returned column name then becomes the SQL name as well.
               Select Case tbl.TableType
                   Case CynoDor.Contracts.Gis.IGis.TableType.NOKIS
                       ' Text values go through HandleQuotes before being embedded in the WHERE
                       ' literal, so they are compared as quoted strings rather than raw text.
                       If maintbl.Column(primaryKeyCol).DataTyp = IColumn.ColDataType.Text Then
                           primaryKeyValue = maintbl.HandleQuotes(primaryKeyValue)
                       End If
                       selName = tbl.UserTableName
                       sql = String.Format("SELECT COUNT(*) FROM {0} WHERE {1}={2}", selName, primaryKeyCol, primaryKeyValue)
                   Case CynoDor.Contracts.Gis.IGis.TableType.GeoConsult To CynoDor.Contracts.Gis.IGis.TableType.GIS4W
                       If maintbl.Column(primaryKeyCol).DataTyp = IColumn.ColDataType.Text Then
                           primaryKeyValue = maintbl.HandleQuotes(primaryKeyValue)
                       End If
                       sql = String.Format("SELECT COUNT(*) FROM {0} WHERE {1}={2}", tbl.NameSql, tbl.Column(primaryKeyCol).NameSql, primaryKeyValue)
                       primaryKeyCol = tbl.Column(primaryKeyCol).NameSql
               End Select

               ' A count above 1 means the key value is not unique. ShowPrimKeyDlg lets a handler
               ' resolve it, then the count is queried again. RefreshSubSelection is raised only
               ' if exactly one row remains.
               retPrimaryKeyValue = tbl.ExecuteScalar(sql, True)
               If Integer.Parse(retPrimaryKeyValue) > 1 Then
                   RaiseEvent ShowPrimKeyDlg(DlgInfo, primaryKeyValue)
                   retPrimaryKeyValue = tbl.ExecuteScalar(sql, True)
                   If Integer.Parse(retPrimaryKeyValue) = 1 Then
                       RaiseEvent RefreshSubSelection()
                   End If
               End If
           End If

           Return primaryKeyCol 			'aktuelle Tabelle hat Primary key relevant für GCF
       End Function

       Private Sub InitHistoryBL() 
           ' History support is only set up for editable dialogs whose Gcf reports history;
           ' HasHistory then mirrors whether InitHistory succeeded.
           If IsReadOnly OrElse (Not Gcf.HasHistory) Then
               Exit Sub
           End If
		HistoryBL = New HistoryBL(Me, DataGis, Gcf)
		HistoryBL.InitHistory()
           HasHistory = HistoryBL.IsInitialized
       End Sub

	Private Sub InitObjektgestaltungBL()
           ' Created only for editable dialogs whose application info enables Objektgestaltung.
           If IsReadOnly OrElse (Not Gcf.GetApplicationInfo.Objektgestaltung) Then						
               Exit Sub
           End If

		ObjektgestaltungBL = New ObjektgestaltungBL("", DataGis)
	End Sub

	Private Sub InitMultiEditorBoxBL()
		' Only the first MultiEditorBox control found for this dialog is bound to the business
		' logic.
		Dim meb As IEnumerable(Of IGcfControlInfo) = Gcf.GetAllControlInfosByTyp(DlgInfo.ID, "MultiEditorBox")
		If meb.IsNotNull Then
			MultiEditorBoxBL = New MultiEditorBoxBL(Me, meb(0))
		End If
	End Sub

	''' <summary>
	''' Creates a select statement for the main table depending on the selected alias object and based on the 
	''' link info of the main table and the alias object table of the gcf.
	''' </summary>
	''' <returns>True, if successful.</returns>
	''' <remarks></remarks>
	Private Function PrepareMainSelectionFromGrafikTab() As Boolean
		Try
			' The dialog table is reached from the graphic table through these links; without any
			' link the selection cannot be mapped and an error names both tables and the Gcf file.
			Dim linkInfos() As LinkInfo = Gcf.LinkBL.GetLinkInfos(DlgInfo.Grafiktabelle, DlgInfo.Tabelle)
			If linkInfos.IsNull Then
				Throw New Exception(String.Format(Resources.Resources.ERR_0023, DlgInfo.Grafiktabelle, DlgInfo.Tabelle, Gcf.FileName))
			End If

			' The current graphic selection is copied to tmpGrafikSelection, then the dialog-table
			' records linked to it are collected in TmpSubdlgSelection.
			DataGis.CreateTempTableFromSelection("tmpGrafikSelection")
			DataGis.CreateTempTable("tmpGrafikSelection", TmpSubdlgSelection, linkInfos)  'Aus MainDialog erzeugen

			' No linked record found: an editable dialog asks whether to create one, and declining
			' closes the sub-selection and returns False.
			If (DataGis.Table(TmpSubdlgSelection).Rows.Count < 1) Then
				If Not IsReadOnly Then
					If Not AskForCopyNewObject(DlgInfo.Grafiktabelle, 1, DlgInfo.Tabelle) Then
						DataGis.Table(TmpSubdlgSelection).Close()
						Return False
					End If
					' The new record gets only its link key, copied from the link source key of
					' the first graphic row. After saving, the temp table is rebuilt so it
					' contains the new record.
					Dim subDlgDt As DataTable = DataGis.Table(DlgInfo.Tabelle).GetDataTable(-1, -1)
					Dim row As DataRow = subDlgDt.NewRow
					Dim pk As String = CStr(DataGis.Table("tmpGrafikSelection").GetRawValue(linkInfos(0).VonTabKey, 0)) ' SelectionTable
					row(linkInfos(0).NachTabKey) = pk
					subDlgDt.Rows.Add(row)
					DataGis.Table(DlgInfo.Tabelle).SaveDataTable(subDlgDt)

                       MainGis.GisData.CreateTempTable("tmpGrafikSelection", TmpSubdlgSelection, linkInfos)
                   Else
                       ' In read-only mode the empty sub-selection is closed but the method still
                       ' returns True.
                       DataGis.Table(TmpSubdlgSelection).Close()
				End If
			End If

			Return True
		Finally
			' tmpGrafikSelection is closed on every path, including when an exception leaves the
			' method.
			DataGis.Table("tmpGrafikSelection").Close()
		End Try
	End Function

	''' <summary>
	''' Asks the user if a copy of an object from the graphic table to the main dialog should be done.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function AskForCopyNewObject(ByVal selTableName As String, ByVal count As Integer, _
	  ByVal newTableName As String) As Boolean
		Dim answer As Boolean
		' The question is only asked for a count of 1; any other count raises an InfoException
		' instead. The answer is filled in ByRef by RaiseYesOrNoDialog.
		If (count = 1) Then
               RaiseYesOrNoDialog(String.Format(Resources.Resources.DLG_0236, selTableName.ToUpper, Environment.NewLine, newTableName.ToUpper), answer)
		Else
			Throw New InfoException(Resources.Resources.WRN_0013)
		End If
		Return answer
	End Function

	''' <summary>
	''' Asks the user if a new object for the main dialog should be created. 
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function AskForCreateNewObject(ByVal mainTable As String) As Boolean
		Dim answer As Boolean
		RaiseYesOrNoDialog(String.Format(Resources.Resources.DLG_0237, Environment.NewLine, mainTable.ToUpper), answer)
		Return answer
	End Function

	''' <summary>
	''' Finds a link from alias object table or sub dialog to a main dialog table.
	''' </summary>
	''' <remarks></remarks>
	Private Sub GetMainDialog()
           ' Stays "-" if no other main dialog is examined, so the warning and debug log still
           ' show a value.
           Dim tableName As String = "-"

           ' Only sub dialogs are redirected; a main dialog keeps its own DlgInfo.
           If DlgInfo.HauptDialog = False Then
               Try
                   'tmpKartei1 Tabelle
                   Dim selTbl = DataGis.Table(DataGis.Selection.BaseTableName)
                   ' The selection is copied into tmpPrepareMainSelection1 in one of three ways,
                   ' as in InitData. If only the selection's base table is NOKIS, the copy is
                   ' keyed by Schluesselspalte and the GIS selection is retargeted to the
                   ' selection table.
                   Select Case (selTbl.TableType)
                       Case CynoDor.Contracts.Gis.IGis.TableType.NOKIS
                           'Copy Selection from NOKIS to tmpKartei Table
                           DataGis.CreateTempTableFromSelection("tmpPrepareMainSelection1")
                           SelectionNameManager.Add("tmpPrepareMainSelection1", "")
                       Case Else
                           If DataGis.Selection.BaseTableType = CynoDor.Contracts.Gis.IGis.TableType.NOKIS Then
                               'Copy Selection from tmpKartei3 Table to tmpKartei Table
                               DataGis.CreateTempTableFromSelection("tmpPrepareMainSelection1", DlgInfo.Schluesselspalte, selTbl.TableType)
                               DataGis.Selection.Set(selTbl.TableType, selTbl.Name)
                               SelectionNameManager.Add("tmpPrepareMainSelection1", "")
                               SelectionNameManager.Add(DataGis.DefaultSelectionTableName, DlgInfo.Tabelle)
                           Else
                               'Copy Selection from tmpKartei3 Table to tmpKartei Table
                               DataGis.CreateTempTableFromSelection("tmpPrepareMainSelection1")
                               SelectionNameManager.Add("tmpPrepareMainSelection1", "")
                           End If
                   End Select

                   ' The first other main dialog that is linked from this table and yields at
                   ' least one linked row wins. A GIS selection is built from those rows and
                   ' DlgInfo is replaced, so later steps work on that main dialog.
                   For Each dlgi In Gcf.GetDialogInfos()
                       If dlgi.HauptDialog AndAlso dlgi.ID <> DlgInfo.ID Then
                           tableName = dlgi.Tabelle
                           If Gcf.LinkBL.LinkExists(DlgInfo.Tabelle, dlgi.Tabelle) Then
                               Dim linkInfos() As LinkInfo = Gcf.LinkBL.GetLinkInfos(DlgInfo.Tabelle, dlgi.Tabelle)

                               If linkInfos.IsNotNull Then
                                   MainGis.GisData.CreateTempTable("tmpPrepareMainSelection1", "tmpPrepareMainSelection2", linkInfos) 'Aus MainDialog erzeugen

                                   SelectionNameManager.Add("tmpPrepareMainSelection2", "")

                                   If DataGis.Table("tmpPrepareMainSelection2").Rows.Count > 0 Then
                                       'Daten gefunden!
                                       DataGis.CreateSelectionFromTable("tmpPrepareMainSelection2", dlgi.Tabelle)
                                       DlgInfo = dlgi

                                       Return
                                   End If
                               End If
                           End If
                       End If
                   Next

                   ' Reached when no main dialog produced rows; the message names the last main
                   ' dialog table examined.
                   Throw New InfoException(String.Format(Resources.Resources.WRN_0010, tableName))
               Finally
                   ' Runs on success and failure alike, logging which main table was chosen or
                   ' last tried.
                   Info.Debug.Write(String.Format("Haupttabelle {0}", tableName), "KarteiBL GetMainDialog")
               End Try
           End If
	End Sub

       Private Sub InitData(ByVal subSelExists As Boolean)
           ' A fresh DataSet is created on every initialisation, discarding tables of any previous
           ' record set.
           KarteiDataSet = New DataSet
           Dim selName As String = GetSelectionNameMain()
           Info.Debug.Write(String.Format("GetSelectionNameMain {0}", selName), "KarteiBL InitData")

           ' Without a sub-dialog selection the GIS selection is copied into the main selection
           ' table. Otherwise the rows of TmpSubdlgSelection for the dialog table are copied.
           If Not subSelExists Then
			Dim selTbl = DataGis.Table(DataGis.Selection.BaseTableName)
			Select Case (selTbl.TableType)
				Case CynoDor.Contracts.Gis.IGis.TableType.NOKIS
					'Copy Selection from NOKIS to tmpKartei Table
                       DataGis.CreateTempTableFromSelection(selName)
                   Case Else
					If DataGis.Selection.BaseTableType = CynoDor.Contracts.Gis.IGis.TableType.NOKIS Then
						'Copy Selection from tmpKartei3 Table to tmpKartei Table
						DataGis.CreateTempTableFromSelection(selName, DlgInfo.Schluesselspalte, selTbl.TableType)
						DataGis.Selection.Set(selTbl.TableType, selTbl.Name)
						SelectionNameManager.Add(DataGis.DefaultSelectionTableName, DlgInfo.Tabelle)
					Else
						'Copy Selection from tmpKartei3 Table to tmpKartei Table
                           DataGis.CreateTempTableFromSelection(selName)
                       End If
			End Select
           Else
               DataGis.CreateTempTableFromTable(TmpSubdlgSelection, selName, DlgInfo.Tabelle)
           End If
           ' TmpSubdlgSelection is closed in both branches once its rows have been taken over.
           DataGis.Table(TmpSubdlgSelection).Close()

		' An empty record set is an error; otherwise the dialog starts on the first record.
		If DataGis.Table(selName).Rows.Count = 0 Then
			Throw New Exception(Resources.Resources.ERR_0024)
		End If

           FetchRecord(0)
	End Sub

	''' <summary>
	''' Fetches the first Record of the recordset "tmpKartei".
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function FetchFirstRecord() As Boolean
           Dim e As New IKarteiBl.SaveDataEventArgs
           ' SenderFunction tells SaveData and its handlers which navigation triggered the save.
           e.SenderFunction = IKarteiBl.SenderFunctionEnum.FetchFirstRecord
		Return FetchRecord(0, e)
	End Function

	''' <summary>
	''' Fetches the previous Record of the recordset "tmpKartei".
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function FetchPrevRecord() As Boolean
           Dim e As New IKarteiBl.SaveDataEventArgs
           e.SenderFunction = IKarteiBl.SenderFunctionEnum.FetchPrevRecord
           ' On the first record this asks for -1, which FetchRecord clamps to 0.
           Return FetchRecord(DataPosition - 1, e)
       End Function

	''' <summary>
	''' Fetches the next Record of the recordset "tmpKartei".
	''' </summary>
	''' <returns></returns>
       ''' <remarks></remarks>
       Public Function FetchNextRecord() As Boolean
           Dim e As New IKarteiBl.SaveDataEventArgs
           e.SenderFunction = IKarteiBl.SenderFunctionEnum.FetchNextRecord
           ' On the last record this asks for DataCount, which FetchRecord clamps back to
           ' DataCount - 1.
           Return FetchRecord(DataPosition + 1, e)
       End Function

	''' <summary>
	''' Fetches the last Record of the recordset "tmpKartei".
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function FetchLastRecord() As Boolean
           Dim e As New IKarteiBl.SaveDataEventArgs
           e.SenderFunction = IKarteiBl.SenderFunctionEnum.FetchLastRecord
           Return FetchRecord(DataCount - 1, e)
       End Function

	''' <summary>
	''' Fetches the specified Record of the recordset "tmpKartei".
	''' </summary>
	''' <param name="index"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Function FetchRecord(ByVal index As Integer) As Boolean
           Return FetchRecord(index, Nothing)
       End Function

	''' <summary>
	''' Fetches the specified Record of the recordset "tmpKartei".
	''' </summary>
	''' <param name="index">Number of record to fetch.</param>
	''' <param name="e">Cancel if true.</param>
	''' <returns>Returns true, if fetching was succesful.</returns>
	''' <remarks></remarks>
       Private Function FetchRecord(ByVal index As Integer, ByRef e As IKarteiBl.SaveDataEventArgs) As Boolean

           Dim ex As System.Exception = Nothing

           ' The application lock is held for the whole fetch and released in Finally. Any
           ' exception is handed to the lock release and the function returns False instead of
           ' rethrowing.
           SetApplicationLock(True, AppLockSender.FetchRec)
           Try
               If e.SenderFunction = IKarteiBl.SenderFunctionEnum.None Then e.SenderFunction = IKarteiBl.SenderFunctionEnum.SingleFetchRecord

			' Pending edits are saved before moving; a handler setting e.Cancel keeps the current
			' record and returns False.
			SaveData(True, e)

			If e.Cancel Then
				Return False
			End If

			ObjectHasChanged = False

			' Out-of-range positions are clamped, e.g. with DataCount 5 an index of 7 becomes 4
			' and -3 becomes 0.
			If index < 0 Then index = 0
			If index > DataCount - 1 Then index = DataCount - 1

               ' The dataset is emptied so that CreateSingleControlSelection does not add tables
               ' during this fetch; AddSelectionsToDataSet refills it afterwards.
               KarteiDataSet.Tables.Clear()

			Dim refreshMainSelection As Boolean
			CreateAllSelections(index)

			' A handler can set the ByRef flag to request a second build of all selections for the
			' same index.
			RaiseEvent AfterSelectionsCreated(refreshMainSelection)

			If refreshMainSelection Then
				CreateAllSelections(index)
			End If

			If MultiEditorBoxBL.IsNotNull Then
				MultiEditorBoxBL.CreateControlSelections()
			End If

               ' A DisableNoDialogOpenUpdate handler can switch the flag off. Nothing here sets it
               ' back, so update functions then run on this and later fetches.
               If NoDialogOpenUpdate Then
                   Dim noDialogOpenUpdateDisabled As Boolean
                   RaiseEvent DisableNoDialogOpenUpdate(noDialogOpenUpdateDisabled)

                   If noDialogOpenUpdateDisabled Then
                       NoDialogOpenUpdate = False
                   End If
               End If

               If Not NoDialogOpenUpdate Then
                   UpdateFunctionsBL.ExecuteFunctions()
                   ' Tables changed by the update functions are rebuilt so their selections show
                   ' the new values.
                   If UpdateFunctionsBL.TablesToReselect.Count > 0 Then
                       RecreateSelections()
                   End If
               End If

               LogEntry()

			' Handlers see BeforeDialogSet with an empty dataset. DataPositionChanged and
			' AfterDialogSet come after the dataset has been refilled.
			RaiseEvent BeforeDialogSet()

               AddSelectionsToDataSet()

               RaiseEvent DataPositionChanged(DataPosition)

               RaiseEvent AfterDialogSet()

               Return True
           Catch exception As System.Exception
               ex = exception
               Return False
           Finally
               If ex.IsNotNull Then
                   SetApplicationLock(False, AppLockSender.FetchRec, ex)
               Else
                   SetApplicationLock(False, AppLockSender.FetchRec)
               End If
           End Try
       End Function

       Private Sub LogEntry()
           ' No access log is written for the StartNET1 table or when logging is disabled.
           If DlgInfo.Tabelle = "StartNET1" OrElse Not Info.AccessLog.Enabled Then
               Return
           End If

           Dim primaryKeyValue As String = String.Empty
           ' The logged key is the first row's value in the current-record table; if the column is
           ' unknown or missing, an empty string is logged.
           Dim tbl As ITable = DataGis.Table(Me.GetSelectionNameCurrent)
           If Not IsNothing(tbl) Then
               Dim dt As DataTable = tbl.GetDataTable
               If dt.IsNotNull Then
                   Dim primaryKeyCol As String = Me.GetPrimaryKeyCol
                   If Not primaryKeyCol.IsEmpty AndAlso dt.Columns.Contains(primaryKeyCol) Then
                       primaryKeyValue = CStr(tbl.GetRawValue(primaryKeyCol, 0))
                   End If
               End If
           End If

           ' A nested dialog appends its level, e.g. table Abc at DialogLevel 2 is logged as "Abc
           ' (2)", while level 0 logs just "Abc".
           Dim tableName As String = DlgInfo.Tabelle & If(DialogLevel = 0, String.Empty, $" ({DialogLevel})")
           Dim appName = "Karteikarte"
           If Gcf.IsNotNull Then appName = Gcf.AppName

           Info.AccessLog.WriteLog(appName, tableName, primaryKeyValue)
       End Sub

       Private ReadOnly Property GetPrimaryKeyCol As String
           Get
               ' The column name is looked up once and cached in _pkName. It comes from the
               ' gmMetaTable row whose TableName is the dialog table and whose Key is PrimaryKey,
               ' falling back to Schluesselspalte when that value is empty.
               If _pkName.IsNullOrEmpty Then
                   _pkName = MiDataGIS.Table("gmMetaTable").ExecuteScalar($"Select Value From gmMetaTable WHERE TableName = {MiDataGIS.HandleQuotes(DlgInfo.Tabelle)} And Key = {MiDataGIS.HandleQuotes("PrimaryKey")}", True)
                   If _pkName.IsEmpty Then _pkName = DlgInfo.Schluesselspalte
               End If
               Return _pkName
           End Get
       End Property

       Private Sub RecreateSelections()
		Dim ctlInfos As New List(Of GcfControlInfo)
		For Each item In UpdateFunctionsBL.TablesToReselect
               Dim tbl As String = GetBaseTableNameFromSelectionName(item)
			' Tables of the dialog itself are skipped; only control selections are rebuilt here.
			If tbl.IsEqual(DlgInfo.Tabelle) Then
                   Continue For
               End If

               ' The control ID is the last underscore-separated part of the selection name, e.g.
               ' a name ending in "_12" rebuilds control 12.
               Dim splits() As String = item.Split("_"c)
			Dim ctlID As Integer = Integer.Parse(splits(splits.GetUpperBound(0)))
			Dim ctlInfo As GcfControlInfo = Gcf.GetControlInfo(ctlID)

			ctlInfos.Add(ctlInfo)
		Next

		If ctlInfos.Count > 0 Then
			CreateControlSelections(ctlInfos)
		End If
	End Sub

	Private Sub CreateAllSelections(ByVal index As Integer)
		Info.Debug.Write("BEGIN", "KarteiBL CreateAllSelections")

		' The current-record table must exist first, because sub-data and function selections are
		' linked from it.
		CreateCurrentSelection(index)

		RaiseEvent BeforeSubDataSelectionsCreated()

		CreateSubDataSelections()

		CreateFunctionSelections()

		Info.Debug.Write("END", "KarteiBL CreateAllSelections")
	End Sub

	Private Sub CreateCurrentSelection(ByVal index As Integer)
		' The position is stored before any selection is built, so GetSelectionName calls and
		' events see the new record.
		_dataPosition = index

		Dim selNameMain = GetSelectionNameMain()
		Dim selNameCurrent = GetSelectionNameCurrent()

		Dim tbl As ITable = DataGis.Table(selNameMain)
		Dim pkCol As String = tbl.PrimaryKeyColumn
		Dim pkVal As String = CStr(tbl.GetRawValue(pkCol, index))
		' Builds a one-row table by filtering the main selection on the primary key value of row
		' index.
		DataGis.CreateTempTable(selNameMain, selNameCurrent, pkCol, pkVal, True)
		CheckPrimaryKeyValue(selNameCurrent)

		' With a graphic table configured, the graphic records linked to the current record get
		' their own table, which non-direct links start from.
		If DlgInfo.Grafiktabelle.IsNotEmpty Then
			Dim selNameCurrentG As String = GetSelectionNameCurrentGrafik()
			Dim linkInfos() As LinkInfo = Gcf.LinkBL.GetLinkInfos(DlgInfo.Tabelle, DlgInfo.Grafiktabelle)

			MainGis.GisData.CreateTempTable(selNameCurrent, selNameCurrentG, linkInfos)	'Beschrifungen/Vorbereitungen
		End If
	End Sub

	''' <summary>
	''' Creates the tmpKartei selctions for all sub layers.
	''' </summary>
	''' <remarks>
	''' This procedure uses the information of the grafik tab which was generated from the GMCReg.*.xml files.
	''' </remarks>
	Private Sub CreateSubDataSelections()
		' Parent ID 0 selects the dialog's top-level controls; containers among them recurse into
		' their children.
		Dim ctlInfos As List(Of IGcfControlInfo) = Gcf.GetSelectionAndContainerControlInfos(DlgInfo.ID, 0)
		CreateControlSelections(ctlInfos)
	End Sub

	Private Sub CreateControlSelections(ByVal ctlInfos As IEnumerable(Of IGcfControlInfo))
		If ctlInfos Is Nothing Then
			Exit Sub
		End If

		' Each entry is cast to GcfControlInfo, the concrete type CreateSingleControlSelection
		' needs.
		For Each ctlInfo As GcfControlInfo In ctlInfos
			CreateSingleControlSelection(ctlInfo)
		Next
	End Sub

	Friend Sub CreateSingleControlSelection(ByVal ctlInfo As GcfControlInfo)
		Info.Debug.Write($"BEGIN ID={ctlInfo.Id}", "KarteiBL CreateSingleControlSelection")

		Dim selName As String
		Dim viaSpecialLink As Boolean = False
		Dim orderBy As String = Nothing

		' Only DocumentBox, DialogBox and LinkBox get their own selection; tab pages and group
		' boxes recurse into their children, and other types are ignored.
		If ctlInfo.Typ = "DocumentBox" OrElse ctlInfo.Typ = "DialogBox" OrElse ctlInfo.Typ = "LinkBox" Then
			Dim selBaseName As String = GetSelectionNameControl(ctlInfo)
			Dim linkInfos() As LinkInfo = GetDialogBoxLinkInfo(ctlInfo)

			' Without link info the control must name a LinkID or a SpecialLink. Only a
			' SpecialLink leads to SpecialSelectExecute filling the table; a LinkID alone creates
			' nothing here.
			If linkInfos.IsNull Then
				'Kein LinkInfo: z.B. "Ausreißer" Unterdlg v. Berechtigte
				Dim linkIDstr As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkID)
				If linkIDstr = "" Then
					linkIDstr = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.SpecialLinks)
					If linkIDstr <> "" Then
						viaSpecialLink = True
					End If
				End If
				If linkIDstr = "" Then
					Throw New Exception(ctlInfo.Typ.ToString & ", ID " & ctlInfo.Id & ": In der Spalte Funktion muss die LinkID oder ein SpecialLink definiert werden.")
                   End If
               Else
                   ' Non-direct links start from the graphic table of the current record when one
                   ' is configured, otherwise from the current-record table.
                   If linkInfos(0).Verbindung <> LinkVerbindung.Direkt AndAlso DlgInfo.Grafiktabelle <> "" Then
                       selName = GetSelectionNameCurrentGrafik()
                   Else
                       selName = GetSelectionNameCurrent()
                   End If

                   ' The link target table must be open; otherwise a warning names the table.
                   If Not DataGis.Table(linkInfos(0).NachTab).Open Then
					Throw New WarningException(String.Format(Resources.Resources.WRN_0030, linkInfos(0).NachTab.ToUpper, Environment.NewLine))
                   End If

				Dim where As String

				' Ordering is only applied for DialogBox and DocumentBox; LinkBox rows keep
				' orderBy Nothing.
				Select Case ctlInfo.Typ
					Case "DialogBox", "DocumentBox"
                           orderBy = BaseBoxGetOrderBy(ctlInfo)
				End Select

				where = BaseBoxGetWhere(ctlInfo)

				DataGis.CreateTempTable(selName, selBaseName, linkInfos, where, orderBy)
			End If

			If viaSpecialLink Then
                   RaiseEvent SpecialSelectExecute(ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.SpecialLinks), selBaseName)
               End If

               ' Outside a fetch the dataset is already filled, so the rebuilt table replaces the
               ' old one directly; during a fetch it is empty and AddSelectionsToDataSet adds the
               ' table later.
               If KarteiDataSet.Tables.Count > 0 Then
                   RemoveDataTable(selBaseName)
                   AddDataTable(DataGis.Table(selBaseName).GetDataTable)
               End If
		ElseIf ctlInfo.Typ = "TabBox" OrElse ctlInfo.Typ = "TabBoxPage" OrElse ctlInfo.Typ = "GroupBox" Then
			CreateControlSelections(Gcf.GetSelectionAndContainerControlInfos(ctlInfo.DialogId, ctlInfo.Id))
		End If
		Info.Debug.Write($"END ID={ctlInfo.Id}", "KarteiBL CreateSingleControlSelection")
	End Sub

	Private Sub CreateFunctionSelections()
		Dim allCtls As List(Of IGcfControlInfo) = UpdateFunctionsBL.GetAllCtlsWithFunctions(DlgInfo.ID)

		' For DialogLevel 0 and dialog ID 7 the prefix is "tmpKartei_0_7_F_".
		Dim prefix As String = $"tmpKartei_{DialogLevel.ToString}_{DlgInfo.ID.ToString}_F_"

		If allCtls?.Count > 0 Then
			' Names are registered only while the manager is empty, so later fetches reuse the
			' names of the first one.
			If Not FunctionSelNameManager.GetBaseTableNames().Any then

				For Each ctl As GcfControlInfo In allCtls
					Dim tbl As String = ctl.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Tabelle_bearbeiten)

					' Empty names, tables already registered and the dialog's own table get no
					' function selection.
					If tbl.IsNotEmpty AndAlso Not FunctionSelNameManager.ContainsBaseTable(tbl) AndAlso tbl <> DlgInfo.Tabelle Then
						Dim name As String
						' Names over 10 characters are shortened to their first 5. On a clash the
						' first 4 plus a counter are tried, e.g. ABCDEFGHIJKL becomes ABCDE, then
						' ABCD1, ABCD2 until the name is free.
						If tbl.Length > 10 Then
							name = prefix & tbl.Substring(0, 5)
							If FunctionSelNameManager.ContainsTempTable(name) Then
								Dim i As Integer = 0
								Do
									i += 1
									name = prefix & tbl.Substring(0, 4) & i.ToString
								Loop While FunctionSelNameManager.ContainsTempTable(name)
							End If
						Else
							name = prefix & tbl
						End If
						FunctionSelNameManager.Add(name, tbl)
					End If
				Next
			End If
		End If

		If FunctionSelNameManager IsNot Nothing Then
			' Each registered table is refilled with the records linked from the current record.
			For Each tbl As String In FunctionSelNameManager.GetBaseTableNames()
				Dim linkInfos() As LinkInfo = Gcf.LinkBL.GetLinkInfos(DlgInfo.Tabelle, tbl)
				DataGis.CreateTempTable(GetSelectionNameCurrent(), FunctionSelNameManager.GetTempTableName(tbl), linkInfos)
			Next
		End If
	End Sub

       Private Sub AddSelectionsToDataSet()
           Info.Debug.Write("BEGIN", "KarteiBL AddSelectionsToDataSet")

           Dim selNameMain As String = GetSelectionNameMain()
           Dim selNameGrafik As String = GetSelectionNameGrafik()
           Dim dt As DataTable
           ' The main and graphic tables hold the whole record set and are left out; only
           ' current-record and control selections are added, followed by the function selections.
           For Each tempTableName As String In SelectionNameManager.GetTempTableNames()
               If tempTableName <> selNameMain AndAlso tempTableName <> selNameGrafik Then
                   dt = DataGis.Table(tempTableName).GetDataTable
                   If dt.IsNotNull Then
                       AddDataTable(dt)
                   End If
               End If
           Next

           For Each tempTableName As String In FunctionSelNameManager.GetTempTableNames()
               Dim dt1 As DataTable = DataGis.Table(tempTableName).GetDataTable
               If dt1.IsNotNull Then
                   AddDataTable(dt1)
               End If
           Next

           Info.Debug.Write("END", "KarteiBL AddSelectionsToDataSet")
       End Sub

End Class
