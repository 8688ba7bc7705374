' Works out control heights for this card and looks up control configuration by database column,
' trigger, id or dialog, either reading and writing values or raising events such as RefreshData,
' SetControlReadOnlyEvent, SetControlVisibleEvent and SetControlFocusEvent for the form to act on.
' Temporary selection names are built once per dialog level and dialog ID, then registered with
' SelectionNameManager so base tables and their selections can be mapped both ways. On saving, a
' changed key value and a deleted main row are carried to forward-linked tables. Each touched
' table is gathered in a list and, in a Finally block, either committed as a whole or rolled back.
' PrintData fills _printTables, which PrintCloseData later closes.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinGrid
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Data.Access
Imports CynoDor.Developer.Kanal
Imports CynoDor.Gis.Symbolisierung
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Shared
Imports CynoDor.Shared.Error
Imports CynoDor.Win.Controls
Imports CynoDor.Data.Access.Autor

Partial Public Class KarteiBL
	Implements IKarteiBl

#Region "Control Properties: Control.Height"
	''' <summary>
	''' Gibt die Höhe des Controls zurück, abhängig vom Eintrag 'Zeilenabstand' aus der Cfg-Datei
	'''             (Konfig/Einstellungen/Datenblätter/Zeilenabstand)
	''' </summary>
	Public Function GetControlHeight(ByVal ctlInfo As GcfControlInfo) As Integer
		' Container-like types take their height from the configured row count; every other type
		' gets one measured text row.
		Select Case ctlInfo.Typ
			Case "DialogBox", "TabBox", "DocumentBox", "PictureBox", "MultiEditorBox", "BrowseBox", "BrowseFileBox"
				Return GetControlHeight(ctlInfo, True)
			Case Else
				Return GetControlHeight(ctlInfo, False)
		End Select
	End Function
	'''<param name="useCfgHeight">Konfig-Wert für Zeilen-Multiplikator zur Höhenberechnung nutzen?</param>
	Public Function GetControlHeight(ByVal ctlInfo As GcfControlInfo, ByVal useCfgHeight As Boolean) As Integer
		' The three statics use -5 as a sentinel for "not yet measured". They are computed on the
		' first call and reused afterwards, so the font of the control passed in that first call
		' decides the row metrics for all later calls.
		Const _CfgRowHeightSub As Integer = -5
		Static _rowHeightSub As Integer = _CfgRowHeightSub
		Const _CfgRowHeightAdd As Integer = -5
		Static _rowHeightAdd As Integer = _CfgRowHeightAdd
		Const _DB As Integer = -5
		Static _cfgRowHeight As Integer = _DB

		' A measured row is CInt(text height) + 6, which is at least 6, so it can never equal the
		' -5 sentinel after the first pass.
		If _rowHeightSub = _CfgRowHeightSub Then
			' A 1x1 bitmap only supplies a Graphics object for MeasureString and the screen DPI.
			' Both objects are disposed right after measuring.
			Dim bmp As New Bitmap(1, 1, PixelFormat.Format32bppArgb)
			Dim gr As Graphics = Graphics.FromImage(bmp)
			Dim tmpStyle As GcfStyleInfo.DeveloperFontStyle = GetFontStyle(ctlInfo, GcfStyleInfo.DeveloperFontStyleType.ControlCaptionTitle)
			Dim textSize As SizeF = gr.MeasureString("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz1234567890", tmpStyle.Font)
			' Scales the configured row spacing from 96 DPI to the actual DPI. Example:
			' ZeilenAbstand 20 at DpiX 144 gives CInt(20 * 1.5) = 30.
			_cfgRowHeight = CInt(DlgInfo.ZeilenAbstand * (gr.DpiX / 96))
			' Single-line height is the caption font's text height plus 6 pixels of padding.
			' Example: 15.3 becomes CInt 15, plus 6, giving 21.
			_rowHeightSub = CInt(textSize.Height) + 6
			gr.Dispose()
			bmp.Dispose()
			' _rowHeightAdd is the extra space a configured row has beyond one text row. Example:
			' 30 - 21 = 9. If the configured row is not taller, nothing is subtracted later.
			If _cfgRowHeight > _rowHeightSub Then
				_rowHeightAdd = _cfgRowHeight - _rowHeightSub
			Else
				_rowHeightAdd = 0
			End If
		End If

		If useCfgHeight Then
			' Hoehe rows of configured height, with the last row trimmed to text height. Example:
			' Hoehe 3, row 30, surplus 9 gives 90 - 9 = 81, which equals 2 * 30 + 21.
			Return ctlInfo.Hoehe * _cfgRowHeight - _rowHeightAdd
		Else
			Return _rowHeightSub
		End If
	End Function
#End Region

#Region "Get - Set properties by: DBSpalte, Trigger or Label (DBSpalte)"
	''' <param name="dbSpalte">'DBSpalte' for control info</param>
	Private Function GetControlInfoByDbSpalte(ByVal dbSpalte As String) As IGcfControlInfo

		' The column name is placed in the filter inside single quotes. A non-null list is indexed
		' at 0 without a count check, so this relies on GetControlInfos returning Nothing when
		' nothing matches. If several controls share the column, the first entry is used.
		Dim _lstControlInfos As List(Of IGcfControlInfo) = Gcf.GetControlInfos(String.Format("DialogID={0} AND DBSpalte='{1}'", DlgInfo.ID, dbSpalte))
		If Not _lstControlInfos Is Nothing Then
			Return _lstControlInfos(0)
		End If

		Return Nothing
	End Function
	''' <param name="trigger">'Trigger'-ID for control info</param>
	Private Function GetControlInfoByTrigger(ByVal trigger As Integer) As IGcfControlInfo

		' The trigger number is compared as a quoted string. Only the first matching control is
		' returned; GetControlInfosByTrigger returns all of them.
		Dim _lstControlInfos As List(Of IGcfControlInfo) = Gcf.GetControlInfos(String.Format("DialogID={0} AND Trigger='{1}'", DlgInfo.ID, trigger))
		If Not _lstControlInfos Is Nothing Then
			Return _lstControlInfos(0)
		End If

		Return Nothing
	End Function
	''' <param name="trigger">'Trigger'-ID for control info</param>
	Private Function GetControlInfosByTrigger(ByVal trigger As Integer) As List(Of IGcfControlInfo)

		' Returns every control on this dialog bound to the trigger, or Nothing. The By-Trigger
		' read-only and visibility setters loop over this list.
		Dim _lstControlInfos As List(Of IGcfControlInfo) = Gcf.GetControlInfos(String.Format("DialogID={0} AND Trigger='{1}'", DlgInfo.ID, trigger))
		If Not _lstControlInfos Is Nothing Then
			Return _lstControlInfos
		End If

		Return Nothing
	End Function
	''' <param name="dialogId">Kartei-ID for control info</param>
	Private Function GetControlInfosByDialogId(ByVal dialogId As Integer) As List(Of IGcfControlInfo)

		' Uses the dialogId argument rather than DlgInfo.ID, so the controls of any configured
		' dialog can be listed.
		Dim _lstControlInfos As List(Of IGcfControlInfo) = Gcf.GetControlInfos(String.Format("DialogID={0}", dialogId))
		If Not _lstControlInfos Is Nothing Then
			Return _lstControlInfos
		End If

		Return Nothing
	End Function
	''' <param name="dbSpalte">'DBSpalte' for control value</param>
	Public Function GetControlValueByDbSpalte(ByVal dbSpalte As String) As String Implements IKarteiBl.GetControlValueByDbSpalte
		' Returns Nothing when no control on this dialog is bound to the column, which callers
		' cannot tell apart from a Nothing data value.
		Dim ctrlInfo As IGcfControlInfo = GetControlInfoByDbSpalte(dbSpalte)
		If Not IsNothing(ctrlInfo) Then
			Return GetDataValue(ctrlInfo)
		End If

		Return Nothing
	End Function
	Public Function GetControlValueById(ByVal ctrlId As Long) As String Implements IKarteiBl.GetControlValueById
		' Looks the id up in the whole configuration, not only in the current dialog.
		Dim ctrlInfo As GcfControlInfo = Gcf.GetControlInfo(ctrlId)
		If Not IsNothing(ctrlInfo) Then
			Return GetDataValue(ctrlInfo)
		End If

		Return Nothing
	End Function
	''' <param name="trigger">'Trigger'-ID for control value</param>
	Public Function GetControlValueByTrigger(ByVal trigger As Integer) As String Implements IKarteiBl.GetControlValueByTrigger
		Dim ctrlInfo As IGcfControlInfo = GetControlInfoByTrigger(trigger)
		If Not IsNothing(ctrlInfo) Then
			Return GetDataValue(ctrlInfo)
		End If

		Return Nothing
	End Function
	Public Function GetDialogLevel() As Integer Implements IKarteiBl.GetDialogLevel
		Return DialogLevel
	End Function
	Public Function GetDialogInfo() As IGcfDialogInfo Implements IKarteiBl.GetDialogInfo
		Return DlgInfo
	End Function
	Public Function GetApplicationInfo() As IGcfFApplicationInfo Implements IKarteiBl.GetApplicationInfo
		Return Gcf.GetApplicationInfo()
	End Function
	''' <param name="dbSpalte">'DBSpalte' for set control value</param>
	Public Sub SetControlValueByDBSpalte(ByVal dbSpalte As String, ByVal value As String, ByRef exMsg As String) Implements IKarteiBl.SetControlValueByDBSpalte
		' After SetDataValue, RefreshData is raised no matter what exMsg received, so the form
		' always re-reads the control's value.
		Dim ctrlInfo As IGcfControlInfo = GetControlInfoByDbSpalte(dbSpalte)
		If Not IsNothing(ctrlInfo) Then
			SetDataValue(ctrlInfo, value, exMsg)
			RaiseEvent RefreshData(ctrlInfo.Id)
		End If
	End Sub
	Public Sub SetControlValueById(ByVal ctrlId As Long, ByVal value As String, ByRef exMsg As String) Implements IKarteiBl.SetControlValueById
		Dim ctrlInfo As GcfControlInfo = Gcf.GetControlInfo(ctrlId)
		If Not IsNothing(ctrlInfo) Then
			SetDataValue(ctrlInfo, value, exMsg)
			RaiseEvent RefreshData(ctrlInfo.Id)
		End If
	End Sub
	''' <param name="trigger">'Trigger'-ID for set control value</param>
	Public Sub SetControlValueByTrigger(ByVal trigger As Integer, ByVal value As String, ByRef exMsg As String) Implements IKarteiBl.SetControlValueByTrigger
		Dim ctrlInfo As IGcfControlInfo = GetControlInfoByTrigger(trigger)
		If Not IsNothing(ctrlInfo) Then
			SetDataValue(ctrlInfo, value, exMsg)
			RaiseEvent RefreshData(ctrlInfo.Id)
		End If
	End Sub
	''' <param name="dbSpalte">'DBSpalte' for change control readonly state</param>
	''' <param name="value">'True' = readonly, 'False' = default set in cfg</param>
	Public Sub SetControlReadOnlyByDbSpalte(ByVal dbSpalte As String, ByVal value As Boolean) Implements IKarteiBl.SetControlReadOnlyByDbSpalte
		' Only the first control bound to the column is affected. SetControlReadOnlyByTrigger
		' affects every control with the trigger.
		Dim ctrlInfo As IGcfControlInfo = GetControlInfoByDbSpalte(dbSpalte)
		If Not IsNothing(ctrlInfo) Then
			RaiseEvent SetControlReadOnlyEvent(ctrlInfo.Id, value)
		End If
	End Sub
	''' <param name="ctrlId">'Id' for change control readonly state</param>
	''' <param name="value">'True' = readonly, 'False' = default set in cfg</param>
	Public Sub SetControlReadOnlyById(ByVal ctrlId As Long, ByVal value As Boolean) Implements IKarteiBl.SetControlReadOnlyById
		' The id is passed on unchecked; handling an unknown id is left to the event's
		' subscribers.
		RaiseEvent SetControlReadOnlyEvent(ctrlId, value)
	End Sub
	''' <param name="trigger">'Trigger'-ID for change control readonly state</param>
	''' <param name="value">'True' = readonly, 'False' = default set in cfg</param>
	Public Sub SetControlReadOnlyByTrigger(ByVal trigger As Integer, ByVal value As Boolean) Implements IKarteiBl.SetControlReadOnlyByTrigger
		Dim ctrlInfos As List(Of IGcfControlInfo) = GetControlInfosByTrigger(trigger)
		' No matching controls means no events at all.
		If ObjectExtensions.IsNull(ctrlInfos) Then Exit Sub

		For Each ctrlInfo As IGcfControlInfo In ctrlInfos
			RaiseEvent SetControlReadOnlyEvent(ctrlInfo.Id, value)
		Next
	End Sub
	''' <param name="dialogId">'Kartei'-ID for change all controls readonly state on current kartei</param>
	''' <param name="value">'True' = readonly, 'False' = default set in cfg</param>
	Public Sub SetControlReadOnlyByDialogId(ByVal dialogId As Integer, ByVal value As Boolean) Implements IKarteiBl.SetControlReadOnlyByDialogId
		' The events are raised on this instance with the ids of the given dialog's controls, even
		' when dialogId differs from the current card.
		Dim ctrlInfos As List(Of IGcfControlInfo) = GetControlInfosByDialogId(dialogId)
		If ObjectExtensions.IsNull(ctrlInfos) Then Exit Sub

		For Each ctrlInfo As IGcfControlInfo In ctrlInfos
			RaiseEvent SetControlReadOnlyEvent(ctrlInfo.Id, value)
		Next
	End Sub
	''' <param name="dbSpalte">'DBSpalte' for change control visible state</param>
	''' <param name="visible">'True' = visible, 'False' = hide</param>
	Public Sub SetControlVisibleByDbSpalte(ByVal dbSpalte As String, ByVal visible As Boolean) Implements IKarteiBl.SetControlVisibleByDbSpalte
		Dim ctrlInfo As IGcfControlInfo = GetControlInfoByDbSpalte(dbSpalte)
		If Not IsNothing(ctrlInfo) Then
			RaiseEvent SetControlVisibleEvent(ctrlInfo.Id, visible)
		End If
	End Sub
	''' <param name="ctrlId">'Id' for change control visible state</param>
	''' <param name="visible">'True' = visible, 'False' = hide</param>
	Public Sub SetControlVisibleById(ByVal ctrlId As Long, ByVal visible As Boolean) Implements IKarteiBl.SetControlVisibleById
		RaiseEvent SetControlVisibleEvent(ctrlId, visible)
	End Sub
	''' <param name="trigger">'Trigger'-ID for change control visible state</param>
	''' <param name="visible">'True' = visible, 'False' = hide</param>
	Public Sub SetControlVisibleByTrigger(ByVal trigger As Integer, ByVal visible As Boolean) Implements IKarteiBl.SetControlVisibleByTrigger
		Dim ctrlInfos As List(Of IGcfControlInfo) = GetControlInfosByTrigger(trigger)
		If ObjectExtensions.IsNull(ctrlInfos) Then Exit Sub

		For Each ctrlInfo As IGcfControlInfo In ctrlInfos
			RaiseEvent SetControlVisibleEvent(ctrlInfo.Id, visible)
		Next
	End Sub
	''' <param name="dialogId">'Kartei'-ID for change the dialog title</param>
	''' <param name="value">title</param>
	Public Sub SetDialogTitleByDialogId(ByVal dialogId As Integer, ByVal value As String, ByVal replace As Boolean) Implements IKarteiBl.SetDialogTitleByDialogId
		' Only relays the request; how replace is applied depends on the subscriber.
		RaiseEvent SetDialogTitle(dialogId, value, replace)
	End Sub
	''' <param name="tableName">name of the table as keyname for the datatable</param>
	Public Function GetBackgroundDataTable(ByVal tableName As String) As DataTable Implements IKarteiBl.GetBackgroundDataTable
		' Returns Nothing when KarteiDataSet holds no table with that name.
		Return KarteiDataSet.Tables(tableName)
	End Function

	''' <param name="dbSpalte">'DBSpalte' for change control set the focus</param>
	Public Sub SetControlFocusByDbSpalte(ByVal dbSpalte As String) Implements IKarteiBl.SetControlFocusByDBSpalte
		Dim ctrlInfo As IGcfControlInfo = GetControlInfoByDbSpalte(dbSpalte)
		If Not IsNothing(ctrlInfo) Then
			RaiseEvent SetControlFocusEvent(ctrlInfo.Id)
		End If
	End Sub
	''' <param name="ctrlId">'Id' for change control set the focus</param>
	Public Sub SetControlFocusById(ByVal ctrlId As Long) Implements IKarteiBl.SetControlFocusById
		RaiseEvent SetControlFocusEvent(ctrlId)
	End Sub
	''' <param name="trigger">'Trigger'-ID for change control set the focus</param>
	Public Sub SetControlFocusByTrigger(ByVal trigger As Integer) Implements IKarteiBl.SetControlFocusByTrigger
		' Unlike the read-only and visibility setters, focus and refresh by trigger act only on
		' the first matching control.
		Dim ctrlInfo As IGcfControlInfo = GetControlInfoByTrigger(trigger)
		If Not IsNothing(ctrlInfo) Then
			RaiseEvent SetControlFocusEvent(ctrlInfo.Id)
		End If
	End Sub
	''' <param name="dbSpalte">'DBSpalte' for refresh control value</param>
	Public Sub SetControlRefreshByDbSpalte(ByVal dbSpalte As String) Implements IKarteiBl.SetControlRefreshByDBSpalte
		Dim ctrlInfo As IGcfControlInfo = GetControlInfoByDbSpalte(dbSpalte)
		If Not IsNothing(ctrlInfo) Then
			RaiseEvent RefreshData(ctrlInfo.Id)
		End If
	End Sub
	''' <param name="ctrlId">'Id' for refresh control value</param>
	Public Sub SetControlRefreshById(ByVal ctrlId As Long) Implements IKarteiBl.SetControlRefreshById
		RaiseEvent RefreshData(ctrlId)
	End Sub
	''' <param name="trigger">'Trigger'-ID for refresh control value</param>
	Public Sub SetControlRefreshByTrigger(ByVal trigger As Integer) Implements IKarteiBl.SetControlRefreshByTrigger
		Dim ctrlInfo As IGcfControlInfo = GetControlInfoByTrigger(trigger)
		If Not IsNothing(ctrlInfo) Then
			RaiseEvent RefreshData(ctrlInfo.Id)
		End If
	End Sub
	Public Sub DialogRefresh() Implements IKarteiBl.DialogRefresh
		' Re-raising DataPositionChanged with the unchanged current position makes listeners
		' reload the whole card.
		RaiseEvent DataPositionChanged(DataPosition)
	End Sub
	Public Sub ExecutePlugInFunction(ByVal functionName As String) Implements IKarteiBl.ExecutePlugInFunction
		' Exceptions from the plug-in are only written to the protocol, so the caller never sees a
		' failure.
		Try
			KarteiPlugInFactory.ExecutePlugInFunction(functionName)
		Catch ex As Exception
			Info.Protocol.Write(ex)
		End Try
	End Sub
	Public Sub AlterTabBoxPageTitle(ByVal ctlInfoTbp As GcfControlInfo, ByVal text As String)
		Dim tbpID As Long = ctlInfoTbp.Id
		Dim tbID As Long = ctlInfoTbp.ParentControlID
		' Only a TabBoxPage that has a parent tab box is handled. The event carries the parent's
		' id first, then the page id.
		If ctlInfoTbp.Typ = "TabBoxPage" AndAlso tbID <> 0 Then
			RaiseEvent AlterTabBoxPageTitleEvent(tbID, tbpID, text)
		End If
	End Sub
#End Region

#Region "Selectionnames"
	''' <summary>
	''' The selection-name fields stay Nothing until first requested. After that the cached name is
	''' returned and registered no further time.
	''' </summary>
	Private _selNameMain As String

	Public Function GetSelectionNameMain() As String Implements IKarteiBl.GetSelectionNameMain
		If IsNothing(_selNameMain) Then
			' Example: DialogLevel 1 and dialog ID 42 give "tmpKartei_1_42", registered against
			' the card's main table.
			_selNameMain = String.Format("tmpKartei_{0}_{1}", DialogLevel.ToString(), DlgInfo.ID)
			SelectionNameManager.Add(_selNameMain, DlgInfo.Tabelle)
		End If
		Return _selNameMain
	End Function
	Private _selNameCurrent As String

	Public Function GetSelectionNameCurrent() As String Implements IKarteiBl.GetSelectionNameCurrent
		If IsNothing(_selNameCurrent) Then
			_selNameCurrent = String.Format("tmpKarteiAkt_{0}_{1}", DialogLevel.ToString(), DlgInfo.ID)
			SelectionNameManager.Add(_selNameCurrent, DlgInfo.Tabelle)
		End If
		Return _selNameCurrent
	End Function
	Private _selNameGrafik As String

	Public Function GetSelectionNameGrafik() As String Implements IKarteiBl.GetSelectionNameGrafik
		If IsNothing(_selNameGrafik) Then
			' The two graphic selection names are registered against Grafiktabelle instead of
			' Tabelle.
			_selNameGrafik = String.Format("tmpKarteiGr_{0}_{1}", DialogLevel.ToString(), DlgInfo.ID)
			SelectionNameManager.Add(_selNameGrafik, DlgInfo.Grafiktabelle)
		End If
		Return _selNameGrafik
	End Function
	Private _selNameCurrentGrafik As String

	Public Function GetSelectionNameCurrentGrafik() As String Implements IKarteiBl.GetSelectionNameCurrentGrafik
		If IsNothing(_selNameCurrentGrafik) Then
			_selNameCurrentGrafik = String.Format("tmpKarteiAktGr_{0}_{1}", DialogLevel.ToString(), DlgInfo.ID)
			SelectionNameManager.Add(_selNameCurrentGrafik, DlgInfo.Grafiktabelle)
		End If
		Return _selNameCurrentGrafik
	End Function
	Private _selNameControl As String

	Public Function GetSelectionNameControl(ByVal ctrlId As Long) As String Implements IKarteiBl.GetSelectionNameControl
		' Returns Nothing for an unknown id; otherwise the name is built by the overload below.
		Dim ctrlInfo As GcfControlInfo = Gcf.GetControlInfo(ctrlId)
		If Not IsNothing(ctrlInfo) Then
			Return GetSelectionNameControl(ctrlInfo)
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Only the prefix is cached. The control id is appended each time, and, unlike the other name
	''' getters, the name is registered on every call. Example: prefix "tmpKarteiCtl_1_42_" and
	''' control 7 give "tmpKarteiCtl_1_42_7".
	''' </summary>
	Public Function GetSelectionNameControl(ByVal ctlInfo As IGcfControlInfo) As String Implements IKarteiBl.GetSelectionNameControl
		Dim baseTblName As String = Nothing
		If IsNothing(_selNameControl) Then
			_selNameControl = String.Format("tmpKarteiCtl_{0}_{1}_", DialogLevel, DlgInfo.ID)
		End If
		Dim selName As String = _selNameControl & ctlInfo.Id.ToString

		Dim fktString As String = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkID)
		' Without a LinkID function item, the name is registered with a Nothing base table.
		If fktString <> "" Then
			Dim linkID As Integer = CInt(fktString)

			' The link chain runs from the card's table to the linked one; the NachTab of the last
			' link is the table the control's selection is based on.
			Dim tmpLinks As ILink.LinkInfo() = Gcf.LinkBL.GetLinkInfos(linkID, DlgInfo.Tabelle)
			Dim ubound As Integer = tmpLinks.Length - 1

			baseTblName = tmpLinks(ubound).NachTab
		End If

		SelectionNameManager.Add(selName, baseTblName)

		Return selName
	End Function
	Public Function GetSelectionNameFromBaseTable(ByVal baseTableName As String) As String Implements IKarteiBl.GetSelectionNameFromBaseTable
		' Maps a base table to its registered temporary selection; the next function does the
		' reverse.
		Return SelectionNameManager.GetTempTableName(baseTableName)
	End Function
	Public Function GetBaseTableNameFromSelectionName(ByVal selName As String) As String Implements IKarteiBl.GetBaseTableNameFromSelectionName
		Return SelectionNameManager.GetBaseTableName(selName)
	End Function
#End Region

#Region "Kartei: Saving"
#Region "Update Keys"
	''' <summary>
	''' Carries a changed key value of the card's main row into forward-linked tables. Every table
	''' changed along the way is committed or rolled back together in the Finally block.
	''' </summary>
	Private Sub UpdateLinkedKeys()
		Dim updInfo As UpdateKeyColumnsStructure
		Dim arrTablesToCommit As New ArrayList()
		Dim doCommit As Boolean = False

		Dim dt As DataTable = GetMainDataTable()
		If (DataTableHasChanges(dt)) Then
			' A row with both Original and Current versions is an existing, modified row. Added or
			' deleted rows leave this method at once.
			If dt.Rows(0).HasVersion(DataRowVersion.Original) AndAlso dt.Rows(0).HasVersion(DataRowVersion.Current) Then
				' key changed
				updInfo.TabName = DlgInfo.Tabelle
				updInfo.KeyCol = DlgInfo.Schluesselspalte
				' A card without a configured key column has no key to carry forward.
				If updInfo.KeyCol = "" Then Exit Sub

				updInfo.OldKeyValue = CStr(dt.Rows(0)(updInfo.KeyCol, DataRowVersion.Original))
				updInfo.NewKeyValue = CStr(dt.Rows(0)(updInfo.KeyCol, DataRowVersion.Current))
			Else
				Exit Sub
			End If
		Else
			Exit Sub
		End If

		Try
			' CheckPrimaryKey returns Nothing when the new key is acceptable. Otherwise the
			' WarningException leaves doCommit False, and the exception propagates after the
			' Finally block runs.
			If updInfo.OldKeyValue <> updInfo.NewKeyValue Then
				Dim errMsg As String = CheckPrimaryKey(updInfo.TabName, updInfo.KeyCol, updInfo.NewKeyValue)
				If errMsg Is Nothing Then
					UpdateKeyColumnsLoop(updInfo, arrTablesToCommit)
					doCommit = True
				Else
					Throw New WarningException(errMsg)
				End If
			End If
		Finally
			' this function handles also the commit/rollback of the Updates on the key column
			For Each updTableName As String In arrTablesToCommit
				' If anything in UpdateKeyColumnsLoop threw, doCommit is still False and every
				' table updated so far is rolled back.
				If doCommit Then
					DataGis.Table(updTableName).Commit()
				Else
					DataGis.Table(updTableName).Rollback()
				End If
			Next
		End Try
	End Sub
	''' <summary>
	''' Follows links from tabName whose first link is forward and not of interval type. For each,
	''' it rewrites the linked table's key column, then recurses from that table using its own
	''' dialog key column. The same old and new key values are used at every depth.
	''' </summary>
	Private Sub UpdateKeyColumnsLoop(ByVal updInfo As UpdateKeyColumnsStructure, ByVal arrTablesToCommit As ArrayList)
		Dim tabName As String = updInfo.TabName
		Dim forwardLinkedTable As String
		For Each forwardLinkedTable In Gcf.LinkBL.GetLinkedTables(tabName, updInfo.KeyCol)
			Dim linkInfolist As ILink.LinkInfo() = Gcf.LinkBL.GetLinkInfos(tabName, forwardLinkedTable)
			If linkInfolist(0).Verbindung = ILink.LinkVerbindung.Vorwärts AndAlso Not linkInfolist(0).LinkTyp.ContainsIC((ILink.LinkTyp.Intervall).ToString()) Then
				' Tables already listed have been updated in this pass and are skipped, so each
				' table is changed at most once per save.
				If Not arrTablesToCommit.Contains(linkInfolist(0).NachTab) Then
					updInfo.TabName = linkInfolist(0).NachTab
					updInfo.KeyCol = linkInfolist(0).NachTabKey

					UpdateKeyColumnsMain(updInfo, arrTablesToCommit)

					' No recursion happens past a linked table that has no dialog or has an empty
					' key column.
					Dim linkedDlgInfo As GcfDialogInfo = Gcf.GetDialogInfo(forwardLinkedTable)
					If ObjectExtensions.IsNotNull(linkedDlgInfo) Then
						updInfo.KeyCol = linkedDlgInfo.Schluesselspalte
						If updInfo.KeyCol <> "" Then
							UpdateKeyColumnsLoop(updInfo, arrTablesToCommit)
						End If
					End If

				End If
			End If
		Next
	End Sub
	Private Sub UpdateKeyColumnsMain(ByVal updInfo As UpdateKeyColumnsStructure, ByVal arrTablesToCommit As ArrayList)
		' A read-only table aborts the whole update with a warning, and the caller rolls back
		' everything already changed.
		If DataGis.Table(updInfo.TabName).ReadOnly Then
			Throw New WarningException(String.Format(CynoDor.Resources.Resources.WRN_0012, updInfo.TabName))
		End If

		' KeyColumn
		Dim tmpTable As IGisData.ITable = DataGis.CreateTempTable(updInfo.TabName, "tmpUpdateKeyCol", updInfo.KeyCol, updInfo.OldKeyValue, True)
		If ObjectExtensions.IsNotNull(tmpTable) Then
			arrTablesToCommit.Add(updInfo.TabName)

			Try
				tmpTable.Column(updInfo.KeyCol).UpdateWithValue(updInfo.NewKeyValue)
			Finally
				tmpTable.Close()
			End Try

			' Update KEYCOL on temp table
			Dim selName As String = SelectionNameManager.GetTempTableName(updInfo.TabName)
			' Rows added in memory are not yet in the database, so their key column is patched in
			' the card's selection table as well. The filter limits this to Added rows.
			If Not (selName Is Nothing) Then
				Dim tmpDataTable As DataTable = KarteiDataSet.Tables(selName)
				Dim tmpDataView As DataView = New DataView(tmpDataTable)
				tmpDataView.RowStateFilter = DataViewRowState.Added
				For Each tmpRow As DataRowView In tmpDataView
					If tmpRow(updInfo.KeyCol).ToString() = updInfo.OldKeyValue Then
						tmpRow(updInfo.KeyCol) = updInfo.NewKeyValue
					End If
				Next
			End If
		End If
	End Sub
#End Region

#Region "Delete Data"
	''' <summary>
	''' Returns True only when the main row was deleted and the deletion was carried to all linked
	''' tables. A deleted DataRow has no Current version.
	''' </summary>
	Private Function DeleteLinkedData() As Boolean
		' if Tab-Data was not deleted, there is nothing to do here
		Dim dt As DataTable = GetMainDataTable()
		If (DataTableHasChanges(dt)) Then
			If dt.Rows(0).HasVersion(DataRowVersion.Current) Then
				' Okay, main Data was not deleted
				Return False
			End If
		Else
			' Data from current tab not deleted (nodelete: all linked records...)
			Return False ' nothing to do
		End If

		Dim ret As Boolean
		Try
			' ret stays False only when an exception escapes. The Finally block then restores the
			' main row so its deletion is not saved, and the exception propagates.
			ret = DeleteLinkedDataMain(DlgInfo.Tabelle, GetSelectionNameCurrent(), True)
		Finally
			If Not ret Then
				' rejected => do not save deletion of main data
				dt.Rows(0).RejectChanges()
			End If
		End Try

		Return ret
	End Function
	''' <summary>
	''' DeleteLinkedDataLoop collects the tables it changed. They are committed and marked for
	''' refresh only if the loop finished; on an exception they are rolled back and the exception
	''' continues.
	''' </summary>
	Public Function DeleteLinkedDataMain(ByVal baseTableName As String, ByVal selTablename As String, ByVal fromFileCard As Boolean) As Boolean
		Dim tablesToCommit As New List(Of String)
		Dim ret As Boolean
		Try
			DeleteLinkedDataLoop(baseTableName, selTablename, tablesToCommit, 0, fromFileCard)
			ret = True
		Finally
			For Each updTableName As String In tablesToCommit
				If ret Then
					DataGis.Table(updTableName).Commit()
					AddModifiedTableToRefresh(updTableName)
				Else
					DataGis.Table(updTableName).Rollback()
				End If
			Next
		End Try

		Return ret
	End Function
	''' <param name="vonTabName">BaseTableName-KeyTableName</param>
	Private Sub DeleteLinkedDataLoop(ByVal vonTabName As String, ByVal vonTabTmpName As String, ByVal arrTablesToCommit As List(Of String), ByVal loopCounter As Integer, ByVal fromFileCard As Boolean)
		' loopCounter is passed by value and marks the depth, so each level has its own temp table
		' name. Example: depth 2 uses "tmpDelete2", distinct from its parent's "tmpDelete1", which
		' stays open while the child is processed.
		loopCounter = loopCounter + 1

		Dim tmpTableName As String = String.Format("tmpDelete{0}", loopCounter)

		' for deleting -> the last main key-value is required -> that's why the selectionname
		Dim linkInfo As ILink.LinkInfo()
		For Each forwardLinkedTable As String In Gcf.LinkBL.GetForwardLinkedTables(vonTabName)
			For Each linkInfo In Gcf.LinkBL.GetLinkInfosList(vonTabName, forwardLinkedTable)
				' A link flagged KeineLoeschWeitergabe does not pass deletion on to its table.
				If Not linkInfo(0).KeineLoeschWeitergabe Then
					If DataGis.Table(forwardLinkedTable).ReadOnly Then
						Throw New WarningException(String.Format(CynoDor.Resources.Resources.WRN_0012, forwardLinkedTable))
					End If
					' Builds the linked table's rows that belong to the parent selection's rows by
					' following the link.
					Dim tmpTable As IGisData.ITable = DataGis.CreateTempTable(vonTabTmpName, tmpTableName, linkInfo)
					If ObjectExtensions.IsNotNull(tmpTable) Then
						' Recursing first means deeper levels are deleted and listed before this
						' table, so the list runs from the deepest table to the base table.
						DeleteLinkedDataLoop(forwardLinkedTable, tmpTableName, arrTablesToCommit, loopCounter, fromFileCard)

						' after the recursive call add the table to the list (tables will be commited in reverse order)
						arrTablesToCommit.Add(forwardLinkedTable)

						' Rows are archived while they still exist, before DeleteAllRows removes
						' them.
						ArchiveAllDeletedRows(tmpTableName, forwardLinkedTable)

						' delete temp table rows only after deleting deeper leveled tables
						DataGis.Table(tmpTableName).DeleteAllRows()
						DataGis.Table(tmpTableName).Close()
					End If
				End If
			Next
		Next

		' Only the top call deletes the base table's own rows and adds that table last to the
		' commit list.
		If loopCounter = 1 Then
			arrTablesToCommit.Add(vonTabName)
			If fromFileCard Then
				' The card archived these rows in DeleteClicked before it deleted them.
				DataGis.Table(GetSelectionNameCurrent()).DeleteAllRows()
			Else
				ArchiveAllDeletedRows(vonTabTmpName, vonTabName)
				DataGis.Table(vonTabTmpName).DeleteAllRows()
			End If
		End If
	End Sub
	''' <summary>
	''' Without history, nothing is archived. The DataTable is given the base table name so archived
	''' rows are filed under the real table rather than the selection.
	''' </summary>
	Private Sub ArchiveAllDeletedRows(ByVal selname As String, ByVal baseTblName As String)
		If HasHistory Then
			Dim tmpDataTable As DataTable = DataGis.Table(selname).GetDataTable
			tmpDataTable.TableName = baseTblName
			Dim tmpView As DataView = New DataView(tmpDataTable)
			For Each tmpRow As DataRowView In tmpView
				HistoryBL.ArchiveDeletedRow(tmpRow)
			Next
		End If
	End Sub
#End Region

#End Region

#Region "Print and Export Tables"
	Public Sub PrintCloseData()
		' Requires PrintData to have run first, since _printTables is created there and holds that
		' run's selection tables.
		For Each tableName As String In _printTables
			DataGis.Table(tableName).Close()
		Next
	End Sub
	''' <summary>
	''' all is passed on to CreateMainBrowseTable together with the "Drucken" purpose.
	''' </summary>
	Public Function PrintData(ByVal all As Boolean) As DataTable
		Dim sql As String = Nothing

		'1. table
		Dim browseTable As New BrowseTable("", DlgInfo.Tabelle)

		'2. create (temporay gis-) tables
		_printTables = New ArrayList()
		' _printTables is reset just before, so PrintCloseData later closes only the tables of
		' this print run.
		CreateMainBrowseTable("Drucken", all, sql)

		'3. Get datatable
		Dim dt As DataTable = DataGis.Table(browseTable.SelName).GetDataTable()
		' The DataTable is renamed from the selection name to the base table name before it is
		' returned.
		dt.TableName = browseTable.BaseName
		_printTables.Add(browseTable.SelName)

		'4. process datatable
		RemoveNonPrintableColumnsFromDataTable(dt)
		PrintChangeColCaption(DlgInfo, dt)
		PrintCheckValues(DlgInfo, dt)

		'5. Return datatable
		Return dt
	End Function
#End Region
End Class
