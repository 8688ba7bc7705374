Imports CynoDor.Gis
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Developer
Imports CynoDor.Data
Imports CynoDor.Data.Linq
Imports CynoDor.Extensions
Imports CynoDor.Gis.Dateiverwaltung
Imports CynoDor.Shared
Imports CynoDor.Res
Imports CynoDor.Shared.Log
Imports CynoDor.Shared.Error
Imports CynoDor.Gis.Mix
Imports CynoDor.Project.Management.Shared.Enums

Namespace Developer
Partial Public Class KarteiBL
    Implements IKarteiBl

#Region "GCFControl"

	Public Function GetTreeBoxDataTable(controlInfo As GcfControlInfo) As DataTable Implements IKarteiBl.GetTreeBoxDataTable
		Dim dt As DataTable
		Dim table = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Table)

		If table = "" Then Throw New WarningException($"In der Spalte Funktion muss eine Tabelle in der Form: {Environment.NewLine}Table=<Tabellenname> eingetragen sein.{Environment.NewLine}Bitte überprüfen Sie das Element {controlInfo.Typ.ToString()} mit der ID {controlInfo.Id} in der GCF.")
		' The table must already be open. A missing Subitem1 column is reported as a warning
		' rather than failing later in the tree box.
		If (DataGis.Table(table).Open) Then
			dt = DataGis.Table(table).GetDataTable
			Dim strFeldname = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Subitem1)
			If (dt.Columns(strFeldname) Is Nothing) Then Throw New WarningException($"Die Spalte {strFeldname.ToUpper()} ist in der Tabelle {table.ToUpper} nicht vorhanden.")
		Else
			Throw New WarningException(String.Format(CynoDor.Resources.Resources.WRN_0030, table.ToUpper, Environment.NewLine))
		End If
		Return dt
	End Function

#End Region

#Region "Daten"

	''' <summary> Gibt zurück ob die Daten seit der letzten Sicherung oder Rollback geändert wurden.
	''' 						 wenn HasChangesIgnoreDeletions und Löschungen ignoriert werden müssen (wenn MainTable = 2 Zeilen)
	''' </summary>
	''' <param name="ignoreDeleted">wenn True und die MainTable 2 Zeilen hat (Cur, Orig), kann bei einer markierten Löschungen false zurückgegeben werden.</param>
	Public Function DataHasChanges(ignoreDeleted As Boolean) As Boolean Implements IKarteiBl.DataHasChanges
		Dim hasChanges As Boolean

		' A deleted first row has no Current version. In that case False is returned without
		' raising DataHasChanged.
		If (ignoreDeleted) Then
			Dim dt = GetMainDataTable()
			If (dt.IsNotNull AndAlso dt.Rows.Count > 0) Then
				Dim row As DataRow = dt.Rows(0)
				If (Not row.HasVersion(DataRowVersion.Current)) Then
					Return False
				End If
			End If
		End If

		hasChanges = CynoDor.Data.DataTools.DataSetHasChanges(KarteiDataSet)
		' ObjectHasChanged, set by UpdatePufferObject, makes the result True even when the dataset
		' itself has no changes.
		If (ObjectHasChanged) Then hasChanges = ObjectHasChanged
		RaiseEvent DataHasChanged(hasChanges)
		Return hasChanges
	End Function

	Public Sub CommitMaintable() Implements IKarteiBl.CommitMaintable
		Dim graphikTable As String = GetCurrentGraphikTableSelectionName
		graphikTable = SelectionNameManager.GetBaseTableName(graphikTable)
		DataGis.Table(graphikTable).Commit()
	End Sub

	''' <summary> Speichern der Inhalte in die Selektion <paramref name="unlock"/> [False] Das Editiermode sperren
	''' </summary>
	Public Sub SaveData(unlock As Boolean, ByRef e As IKarteiBl.SaveDataEventArgs) Implements IKarteiBl.SaveData
		' In read-only mode only MultiEditorBox changes are saved. No lock is taken and no events
		' are raised.
		If (IsReadOnly) Then
			If (Me.MultiEditorBoxHasChanges) Then
				Me.MultiEditorBoxSaveChanges()
			End If

		Else
			Dim dataChanged As Boolean = False
			Dim enx As Exception = Nothing

			SetApplicationLock(True, AppLockSender.SaveData)

			Try
				dataChanged = DataHasChanges(False)
				e.DataHasChanges = dataChanged

				RaiseEvent BeforeDataApplied(e)
				' Exit Sub inside the Try still runs the Finally block, so a cancel does not skip
				' the unlock rules.
				If (e.Cancel) Then Exit Sub


				If (dataChanged) Then
					' The flag is set before the linked deletion, so it stays True even when
					' DeleteLinkedData ends the save early.
					DataGisCommitted = True


					If (DeleteLinkedData()) Then Exit Sub
					' Linked keys are updated before any table is written, and the update
					' functions run only after all tables are saved.
					UpdateLinkedKeys()


					'zuerst die Daten speichern, ....
					For Each dt As DataTable In KarteiDataSet.Tables
						SaveDataTable(dt)
					Next

					Me.UpdateFunctionsBL.ExecuteFunctions()
				End If
				'die Steuerdaten eintragen evt. speichern
				RaiseEvent SaveInnerDialog(0)

				If (dataChanged) Then
					ApplyTextLabel()
					RaiseEvent AfterDataApplied()
				End If

			Catch ex As DBConcurrencyException
				' A concurrency conflict is wrapped with a user message; the original exception is
				' kept as the inner exception.
				enx = New Exception($"Diese Daten wurden zeitgleich von einem anderen Benutzer geändert.{Environment.NewLine}Ihre Änderungen können nicht übernommen werden!",
									ex)

			Catch ex As Exception
				enx = ex

			Finally
				' The lock stays held only after a successful save with changes when unlock is
				' False, or when nothing changed and AppLockBase is set. An error always releases
				' it, and the exception is handed to the lock instead of being rethrown.
				If (unlock OrElse enx IsNot Nothing) OrElse (dataChanged = False AndAlso AppLockBase = False) Then
					If (enx Is Nothing) Then
						SetApplicationLock(False, AppLockSender.SaveData)
					Else
						SetApplicationLock(False, AppLockSender.SaveData, enx)
					End If
				End If

			End Try

		End If
	End Sub

	Public Function MultiEditorBoxHasChanges() As Boolean Implements IKarteiBl.MultiEditorBoxHasChanges
		Return Me.MultiEditorBoxBL.IsNotNull AndAlso Me.MultiEditorBoxBL.DataSetHasChanges()
	End Function

	Public Sub MultiEditorBoxSaveChanges() Implements IKarteiBl.MultiEditorBoxSaveChanges
		Me.MultiEditorBoxBL.SaveInnerDialog(0)
	End Sub

	Private Sub SaveDataTable(dt As DataTable)

		If Not CynoDor.Data.DataTools.DataTableHasChanges(dt) Then Exit Sub

		'HistorySpeicherung für Dokumentation Autor Löschungen 232
		If HasHistory = True Then
			' History is archived from the table before it is written to the base table.
			HistoryBL.ArchiveChangesByDataTable(dt)
		End If
		'Gestaltungsdaten abholen
		If dt.TableName = GetSelectionNameCurrent() Then
			If ObjektgestaltungBL IsNot Nothing Then
				' im Inneren von SetAutostyle wird der Textcode ausser Kraft gesetzt, wenn eine Sammlung vorhanden ist.
				ObjektgestaltungBL.SetAutoStyle(DlgInfo.AutoStyleSpalte, dt.TableName, DlgInfo.Tabelle, dt)
			End If
		End If
		' ermittelt den Basetable Namen der Selektionstabelle
		Dim baseTablename = SelectionNameManager.GetBaseTableName(dt.TableName)
		' Änderungen in der Basename Tabelle (da sind immer alle Änderungen)
		DataGis.Table(baseTablename).SaveDataTable(dt)
		' löst bei Übernehmen ein Refresh dieser Dialoge aus
		AddModifiedTableToRefresh(baseTablename)
	End Sub

	''' <summary> Speichert die Inhalte in die Selektion, wenn Not ReadOnly
	''' </summary>
	Public Sub ApplyData() Implements IKarteiBl.ApplyData
		Dim e As New IKarteiBl.SaveDataEventArgs With {.SenderFunction = IKarteiBl.SenderFunctionEnum.ApplyData}
		ApplyData(e)
		' SaveOuterDialog is raised even when the save was cancelled.
		RaiseEvent SaveOuterDialog()
	End Sub

	''' <summary> Speichert die aktuellen DB- und Steuerdaten: Wird dem Dialog von extern übergeordneten BL gesetzt, damit die Businesslogik auf den Dialog zugreifen
	'''  	kann wenn der Dialog Focus gegeben wurde. Extern Übergeordnet = z.B. Presenter eines UserControls, MDI_Form, ...
	''' </summary>
	Public Sub ApplyData(ByRef e As IKarteiBl.SaveDataEventArgs) Implements IKarteiBl.ApplyData
		FetchRecord(DataPosition, e)
	End Sub

	Public Sub DeleteData(ByRef cancel As Boolean, closeDialog As Boolean) Implements IKarteiBl.DeleteData
		DeleteClicked(cancel)

		' The flag passed to CloseDialog is not read back.
		If Not cancel AndAlso closeDialog Then
			Dim e As Boolean = False
			RaiseEvent CloseDialog(e)
		End If
	End Sub


	Public Sub DeleteClicked(ByRef cancel As Boolean) Implements IKarteiBl.DeleteClicked
		RaiseEvent BeforeObjectDelete(cancel)
		If cancel Then Exit Sub
		For Each dr As DataRowView In New DataView(GetMainDataTable)
			If HasHistory = True Then
				' Each row is archived before Delete, while its values are still readable.
				HistoryBL.ArchiveDeletedRow(dr)
			End If
			dr.Delete()
		Next

		Dim applyToDB As Boolean = (EntryDialogLevel = DialogLevel)
		Dim ea As New IKarteiBl.SaveDataEventArgs With {.SenderFunction = IKarteiBl.SenderFunctionEnum.DeleteClicked}
		' The deletion is written, and the lock released, only when this dialog is the entry
		' level. Nested dialogs leave both to the outer one.
		SaveData(applyToDB, ea)
	End Sub

	Public Sub OkClicked(ByRef cancel As Boolean) Implements IKarteiBl.OkClicked
		cancel = False
		Dim e As New IKarteiBl.SaveDataEventArgs With {.SenderFunction = IKarteiBl.SenderFunctionEnum.OKClicked}
		SaveData(EntryDialogLevel = DialogLevel, e)

		' The change flag is cleared even if the save was cancelled.
		ObjectHasChanged = False
		cancel = e.Cancel

		' DialogOK depends on DataGisCommitted, which a Commitable command button can also set
		' without any data change.
		If (DataGisCommitted) Then RaiseEvent DialogOK(cancel)
	End Sub

	Public Sub ShowHistory() Implements IKarteiBl.ShowHistory
		If HasHistory Then HistoryBL.Show()
	End Sub

	''' <summary> Speicherung der Textlabel wenn Sie existieren vom DatenDialog </summary>
	Private Sub ApplyTextLabel()
		Dim textlabelTable = Gcf.GetTextLabelTables(DataGis)

		' keinen Fehler werfen, wenn die zugehörige Tabelle nicht existiert.
		If (textlabelTable.Contains(DlgInfo.Tabelle) AndAlso MainGIS.GisData.Table($"{DlgInfo.Tabelle}Label").Open) Then
			' Basename der Selektionstabelle
			Dim basename = MainGIS.GisData.Selection.BaseTableName
			' After the selection is created, the base name is read again, because the query
			' columns depend on it.
			If (basename <> DlgInfo.Tabelle) Then
				' wenn die Selection verschieden von der Dialogtabelle ist wird in die Tabelle aus dem Namen eine Selektion erzeugt
				Dim tmpSelNameCurrent As String = GetSelectionNameCurrent()
				MainGIS.GisData.CreateSelectionMiFromTable(tmpSelNameCurrent, DlgInfo.Tabelle)

				basename = MainGIS.GisData.Selection.BaseTableName
			End If
			' die zugehörige Textlabeltabelle reimportieren
			Dim mixeddatagis = GisExtensions.ToMixDataGis(MainGIS.GisData)
			If mixeddatagis.IsNotNull Then
				Dim tableType = mixeddatagis.Table(_DlgInfo.Tabelle).TableType
				Select Case tableType
					Case IGis.TableType.NotExists
						' Without an existing dialog table, the label reimport is skipped, but the
						' style menu command still runs.
						Exit Select
					Case Else
						mixeddatagis.OpenOrRefreshInMi(GetSelectionNameCurrent, "BSelSQL", tableType, ApplicationInfoDev.GetInfoDev.GetQueryColumns(basename, True))
				End Select
			End If

			' Setzen der Styleinformation des Textlabel
			MainGIS.GisApplication.RunMenuCommand(21100)
		End If
	End Sub

	Public Sub RollbackMainTable() Implements IKarteiBl.RollbackMainTable
		Dim graphikTable As String = GetCurrentGraphikTableSelectionName
		graphikTable = SelectionNameManager.GetBaseTableName(graphikTable)
		DataGis.Table(graphikTable).Rollback()
	End Sub

#End Region

#Region "Sonderfunktion"

	Public Function GetSpecialButtonPicIndex(controlInfo As GcfControlInfo) As Int32 Implements IKarteiBl.GetSpecialButtonPicIndex
		' Val reads only the leading number, e.g. "3abc" gives 3, and gives 0 when there is none.
		Return CInt(Val(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Picture)))
	End Function

	Public Function GetSpecialButtonEnabled(controlInfo As GcfControlInfo) As Boolean Implements IKarteiBl.GetSpecialButtonEnabled
		Dim val As Boolean = False
		Dim functionScaleName = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Scale)
		' Stays False unless an event handler sets it.
		RaiseEvent SpecialButtonGetEnabled(controlInfo, val)
		Return val
	End Function

	Public Function GetSpecialButtonCaption(controlInfo As GcfControlInfo) As String Implements IKarteiBl.GetSpecialButtonCaption
		Dim val As String = Nothing
		RaiseEvent SpecialButtonGetCaption(controlInfo, val)
		' In VB, an empty string equals Nothing, so an empty caption from a handler also falls
		' back to Text1.
		If val = Nothing Then Return controlInfo.Text1
		Return val
	End Function

	Public Sub SpecialButtonHandler(controlInfo As GcfControlInfo) Implements IKarteiBl.SpecialButtonHandler
		RaiseEvent SpecialButtonExecute(controlInfo)
	End Sub

	Public Function GetObjectButtonEnabled() As Boolean Implements IKarteiBl.GetObjectButtonEnabled
		Return DataGis.Table(TmpObjectSelection).Open
	End Function

	Public Sub UpdatePufferObject() Implements IKarteiBl.UpdatePufferObject
		Dim selname As String = GetCurrentGraphikTableSelectionName
		DataGis.Table(selname).UpdateTableObjectWithFirstSelTabObject(TmpObjectSelection)
		' This makes DataHasChanges report True for the graphic object change.
		ObjectHasChanged = True
	End Sub

	Public Sub DeletePufferobject() Implements IKarteiBl.DeletePufferobject
		Dim baseTableName As String
		' The base name has to be read before the rows are deleted and the table is closed.
		baseTableName = DataGis.Table(TmpObjectSelection).GetRawValue("Basename", 0)
		DataGis.Table(TmpObjectSelection).DeleteAllRows()
		DataGis.Table(TmpObjectSelection).Close()
		DataGis.Table(baseTableName).Commit() 'um das delete=1 zurückzusetzen
	End Sub

	Public ReadOnly Property PuffertObjectTabelIsReadonly() As Boolean Implements IKarteiBl.PuffertObjectTabelIsReadonly
		Get
			Return DataGis.Table(TmpObjectSelection).ReadOnly
		End Get
	End Property

	Public Sub CommandButtonHandler(controlInfo As GcfControlInfo) Implements IKarteiBl.CommandButtonHandler
		Dim storeData As Boolean = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Store).ToBool


		' With Store set, the data is applied both before the function runs and again after it, so
		' the function sees the saved record.
		If storeData = True Then
			ApplyData()
		End If
		Dim fktText = Me.UpdateFunctionsBL.PrepareFunctionSelect(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Function))
		Dim objTabs As String = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.FunctionObjects)

		' alle Object-Tabellen zu einer Liste verarbeiten
		Dim tabs = If(objTabs.IsEmpty(True), New List(Of String), objTabs.Split(","c).ToList)

		' Metadata Tables wie GmGroupTabls werden in MiDataGis ausgeführt wegen der Position der Selection.MI_Style Column
		' MI_Style läuft bei des Verwendung von MiTableMiStyle.Add Nichts, wodurch Undefined must be a Mapinfo Style angezeigt wird.
		If tabs.Any AndAlso tabs.First.IsIn("Mi", "Mapinfo") Then
			' Functions run in MiDataGIS register no tables for refresh.
			MiDataGIS.Execute(fktText, True)

		Else
			' Fallback order: the Table item first, then the dialog's own table.
			If Not tabs.Any Then
				tabs.AddUnique(controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Table), True)
			End If
			If Not tabs.Any Then
				tabs.AddUnique(Gcf.GetDialogInfo(controlInfo.DialogId).Tabelle, False)
			End If

			DataGis.Execute(fktText, tabs.First, True)

			AddModifiedTablesToRefresh(tabs)
		End If



		If storeData = True Then
			ApplyData()
		End If

		' GENO-66 wenn die Function.Commitable gesetzt ist, wird das Flag DataGisCommitted (auch bei nur LookupDialog) gesetzt
		Dim functionCommitable As Boolean = controlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Commitable).ConvertTo(Of Boolean)(False)
		If functionCommitable Then
			DataGisCommitted = True
		End If
	End Sub

#End Region

#Region "System"

	Public Sub CleanUp() Implements IKarteiBl.CleanUp
		' Alle TempTableNames der Selections schließen
		For Each selName In SelectionNameManager.GetTempTableNames
			DataGis.Table(selName).Close()
		Next
		'GENO-60 alle Temptablen der functionSelection schließen
		For Each selName In FunctionSelNameManager.GetTempTableNames
			DataGis.Table(selName).Close()
		Next
		' Errors from inner-dialog cleanup are swallowed so the MultiEditorBox and Gcf cleanup
		' still run.
		Try
			CleanUpAllInnerDialogs()
		Catch
		End Try

		MultiEditorBoxBL?.CleanUp()
		Gcf.CleanUp()
	End Sub

	Private Sub CleanUpAllInnerDialogs()
		Dim ctrls = DirectCast(Gcf.GetControlInfos($"DialogID = {DlgInfo.Id} AND TYP = '{"InnerDialog"}' AND Funktion LIKE '*{IGcfControlInfo.ItemNameEnum.InnerDialog}=*'"), GcfControlInfo())
		If (ctrls.IsNotNull) Then
			Dim dialogId As Integer
			For Each ctrlInfo In ctrls
				dialogId = Integer.Parse(ctrlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.InnerDialog))
				' Only positive inner dialog ids raise CleanUpInnerDialog.
				If (dialogId > 0) Then
					RaiseEvent CleanUpInnerDialog(ctrlInfo.Id)
				End If
			Next
		End If
	End Sub



	Public Sub FetchfirstcfgAdresse() Implements IKarteiBl.FetchfirstcfgAdresse
		If (DataGis.Table("cfg_Adresse").Open) Then
			ApplicationGis.Execute($"Fetch first from {"cfg_Adresse"}", True)
		End If

	End Sub


#Region "Tabellen refresh nach save data"

	''' <summary> Aktualisiert die Tabellen, die seit <see cref="AddModifiedTableToRefresh"/> geändert wurden und alle Dialoge
	''' die diese Tabelle im GreDialogs table ausweisen. Wenn ein Refresh einer Selektion durchgeführt wurde, wird diese MiTempTable und Selektion wieder geschlossen 
	''' </summary>
	''' <param name="additionalTables">Lookup und Multieditorbox tabellen, die im Extenden sind</param>
	Public Sub RefreshModifiedTables(Optional additionalTables As List(Of String) = Nothing) Implements IKarteiBl.RefreshModifiedTables
		ApplicationInfoDev.GetInfo.Debug.Write("RefreshModifiedTables Start", "karteiBL")
		Dim tablesToRefresh = SelectionNameManager.GetModifiedTableNames
		' additionalTables are refreshed only when at least one table was modified. The modified
		' list is cleared in every case.
		If (tablesToRefresh.Any) Then
			Dim groupCol = New List(Of String) From {"GroupID", "TableName", "TableRefresh", "TableDbPathID", "TableOpen"}
			Dim dt = MiDataGIS.Table("GmGroupTable").GetDataTable(groupCol)
			' Alle geöffneten Tabellen mit Datenbankpfad ohne z.B. Lookup Tabellen
			Dim groups = (From row As DataRow In dt Where row.GetString("TableDbPathID", "", DataRowVersion.Default) <> "" And row.GetBoolean("TableOpen", False, DataRowVersion.Default)).ToList
			' Alle GroupIDs der geänderten zu aktualisierenden Tabellen
			Dim groupIds = (From row In groups
							Where tablesToRefresh.Contains(row.GetString("TableName", "", DataRowVersion.Default))
							Select row.GetString("GroupID", "", DataRowVersion.Default) Distinct).ToList
			' Alle Tabellen, die refresht werden müssen
			Dim tablesInGroups As List(Of String) = (From row In groups
													 Where groupIds.Contains(row.GetString("GroupID", "", DataRowVersion.Default))
													 Select row.GetString("TableName", "", DataRowVersion.Default)).ToList
			' Extended Lookup Tabellen hinzufügen
			tablesInGroups.AddRangeUnique(additionalTables)

			If tablesInGroups.Any Then
				For Each tabName In tablesInGroups
					DataGis.Table(tabName).Refresh()
					ApplicationInfoDev.GetInfo.Debug.Write($"Server Refresh {tabName}", "karteiBL RefreshModifiedTables")
				Next
				CloseMiTempTables(tablesInGroups)
			End If
		End If
		SelectionNameManager.GetModifiedTableNames.Clear()
		ApplicationInfoDev.GetInfo.Debug.Write("RefreshModifiedTables End", "karteiBL")
	End Sub

	' fügt die Tabelle zu den zu aktualisierenden (in RefreshModifiedTables) hinzu
	''' <summary> fügt eine tabelle zur Aktualisierungsliste (Selektionstabelle)
	''' Verwendung bei Refresh/Commit der MainTable von geänderten Tabellen in den extended Dialogen 
	''' </summary>
	Public Sub AddModifiedTableToRefresh(tableName As String) Implements IKarteiBl.AddModifiedTableToRefresh
		SelectionNameManager.AddModifiedTable(tableName)
		' The table is also registered with the parent so that the outer dialog's refresh covers
		' it.
		If ParentSelNameManager.IsNotNull Then
			ParentSelNameManager.AddModifiedTable(tableName)
		End If
	End Sub

	Public Sub AddModifiedTablesToRefresh(tableNames As List(Of String)) Implements IKarteiBl.AddModifiedTablesToRefresh
		SelectionNameManager.AddModifiedTables(tableNames)
		If ParentSelNameManager.IsNotNull Then
			ParentSelNameManager.AddModifiedTables(tableNames)
		End If
	End Sub

	''' <summary> schließt alle MiTempTablen von Selektionen, nach dem Refresh und alle Fenster sowei die temp Selection </summary>
	''' <param name="tablesRefreshed">alle MiTempTablen die keine zugehörige Selection mehr haben und geschlossen werden</param>
	Private Sub CloseMiTempTables(tablesRefreshed As List(Of String))
		Try
			For Each tName As String In ApplicationGis.Tables.GetList(True)
				' MiTempTables die refresht wurden und keine zugehörige Selection als BaseTableName mehr haben
				Dim tab As IGisData.ITable = MiDataGIS.Table(tName)
				' Every temporary table in the application is closed here, not only those in
				' tablesRefreshed.
				If tab.Temporary Then
					tab.Close()
					ApplicationInfoDev.GetInfo.Debug.Write($"Close TempTable {tName}", "karteiBL CloseMiTempTables")
				End If
			Next
			' The selection is closed only when its base table was refreshed.
			If MiDataGIS.Selection.BaseTableName.IsIn(tablesRefreshed) Then
				MiDataGIS.Selection.Close()
				ApplicationInfoDev.GetInfo.Debug.Write("Close Selection", "karteiBL CloseMiTempTables")
			End If
			ApplicationGis.Window(1008).Close()
		Catch ex As Exception
			' Errors are logged, not rethrown, so a failed close does not abort the refresh.
			ApplicationInfoDev.GetInfo.Protocol.Write(ex)
		End Try
	End Sub

#End Region

#Region "EventWrapper"
	''' <summary> Wird nach jedem DAtenreFresh des Dialogs ausgelöst </summary>
	Public Sub DialogDataRefreshed() Implements IKarteiBl.DialogDataRefreshed
		RaiseEvent AfterDialogDataRefreshed()
	End Sub

	Public Sub DialogOpened() Implements IKarteiBl.DialogOpened
		RaiseEvent AfterDialogOpen()

	End Sub

	Public Sub DialogClosed() Implements IKarteiBl.DialogClosed
		RaiseEvent AfterDialogClosed()

	End Sub
#End Region

#End Region

#Region "GcfData"

	Public Function GetControlHeight(ctlInfo As GcfControlInfo) As Integer Implements IKarteiBl.GetControlHeight
		Select Case ctlInfo.Typ
			' Only these types span Hoehe rows. All others get the single measured text-row
			' height.
			Case "MultiEditorBox", "PictureBox", "DocumentBox", "TabBox", "DialogBox", "BrowseBox", "BrowseFileBox"
				Return GetControlHeight(ctlInfo, True)
			Case Else
				Return GetControlHeight(ctlInfo, False)
		End Select
	End Function

	''' <summary>
	''' The three Static values are measured on the first call and then kept for this instance, so
	''' the font and DPI of that first control apply to every later control. For example,
	''' ZeilenAbstand 24 at DpiX 144 gives RowDistance 36; a text height of 15 gives ControlHeight
	''' 21 and an adder of 15; a configured Hoehe of 3 then yields 3 * 36 - 15 = 93.
	''' </summary>
	Public Function GetControlHeight(ctlInfo As GcfControlInfo, useCfgHeight As Boolean) As Integer Implements IKarteiBl.GetControlHeight
		Static ControlHeight As Integer = -5 ' NOVALUE
		Static ControlHeightAdder As Integer = NOVALUE
		Static RowDistance As Integer = NOVALUE

		Dim result As Integer
		If ControlHeight = NOVALUE Then
			Using bmp As New Bitmap(1, 1, Imaging.PixelFormat.Format32bppArgb)
			Using g = Graphics.FromImage(bmp)
			Dim fontStyleEdit = GetFontStyle(ctlInfo, GcfStyleInfo.DeveloperFontStyleType.Editor)
			Dim szText As SizeF = g.MeasureString("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz1234567890", fontStyleEdit.Font)

			RowDistance = CInt(DlgInfo.ZeilenAbstand * (g.DpiX / 96))
			ControlHeight = CInt(szText.Height) + 6
			End Using
			End Using
			' The adder keeps a multi-row control from overshooting its last row. When the text
			' row is already taller than the row distance, nothing is subtracted.
			If RowDistance > ControlHeight Then
				ControlHeightAdder = RowDistance - ControlHeight
			Else
				ControlHeightAdder = 0
			End If
		End If
		If useCfgHeight Then
			result = ctlInfo.Hoehe * RowDistance - ControlHeightAdder
		Else
			Return ControlHeight
		End If
		Return result
	End Function

	Private Function GetControlInfoByDbSpalte(dbSpalte As String) As IGcfControlInfo
		Dim infos = Gcf.GetControlInfos($"DialogID={DlgInfo.Id} AND DBSpalte='{dbSpalte}'")
		If infos IsNot Nothing Then
			' Only the first match is returned. Nothing means no control matched.
			Return infos(0)
		End If
		Return Nothing
	End Function

	Private Function GetControlInfoByTrigger(trigger As Int32) As IGcfControlInfo
		Dim infos = Gcf.GetControlInfos($"DialogID={DlgInfo.Id} AND Trigger='{trigger}'")
		If infos IsNot Nothing Then
			Return infos(0)
		End If
		Return Nothing
	End Function

	Private Function GetControlInfosByTrigger(trigger As Int32) As IGcfControlInfo()
		Dim infos = Gcf.GetControlInfos($"DialogID={DlgInfo.Id} AND Trigger='{trigger}'")
		If infos IsNot Nothing Then
			Return infos
		End If
		Return Nothing
	End Function

	Private Function GetControlInfosByDialogId(dialogId As Int32) As IGcfControlInfo()
		Dim infos = Gcf.GetControlInfos($"DialogID={dialogId}")
		If infos IsNot Nothing Then
			Return infos
		End If
		Return Nothing
	End Function

#End Region

End Class
End Namespace
