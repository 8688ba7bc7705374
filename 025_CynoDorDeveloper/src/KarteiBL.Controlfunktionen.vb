' Provides the control-level helpers of a record dialog: constructor and Init overloads that
' forward to InitBL, wrapping of errors with the dialog's table and key value, link and sort-order
' lookups for list boxes, showing the current record or all records on the map, font styles and
' numeric input masks, and reading and writing the current record's column values. The methods
' share DlgInfo, Gcf, DataGis and KarteiDataSet, so those must be set before any helper here is
' called. All value reads and writes go through GetMainDataTable and use its row 0, so the current
' selection's table must already hold that row.
Imports System.Text
Imports System.Windows.Forms
Imports CynoDor.Data
Imports CynoDor.Developer.HtmlHelper
Imports CynoDor.Gis
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Shared
Imports CynoDor.Shared.[Error]
Imports Infragistics.Win.UltraWinTree
Imports Res = CynoDor.Resources.Resources
Imports CynoDor.Extensions
Imports CynoDor.Project.ManagementData
Imports CynoDor.Win.Controls
Imports CynoDor.Developer.Kanal
Imports LinkInfo = CynoDor.Contracts.Data.Tables.ILink.LinkInfo
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Data.IDataGisMain
Imports CynoDor.Gis.Enums

Partial Public Class KarteiBL
	Implements IKarteiBl

#Region "Member"


#End Region

#Region "New"

	Public Sub New(vollLizenz As Boolean)
		Me.VollLizenz = vollLizenz
	End Sub

	Public Sub New(mapId As String, vollLizenz As Boolean)
		Me.VollLizenz = vollLizenz
		Me.MapId = mapId
	End Sub

	''' <summary>
	''' The public overload passes dialog id 0 and no table name; each Friend overload supplies one
	''' of those two instead.
	''' </summary>
	Public Function Init(cfg As Gcf, gis As CynoDor.Contracts.Gis.IGisMain, dlgLevel As Integer) As Integer
		Info.Debug.Write("", "KarteiBL Init")
		Return InitBL(cfg, gis, dlgLevel, 0, Nothing)
	End Function

	Friend Function Init(cfg As Gcf, gis As CynoDor.Contracts.Gis.IGisMain, dlgLevel As Integer, selTableName As String) As Integer
		Return InitBL(cfg, gis, dlgLevel, 0, selTableName)
	End Function

	Friend Function Init(ByRef cfg As Gcf, gis As CynoDor.Contracts.Gis.IGisMain, dlgLevel As Integer, dlgId As Long) As Integer
		Return InitBL(cfg, gis, dlgLevel, dlgId, Nothing)
	End Function


#End Region

#Region "Init"

	''' <summary>
	''' Info and warning exceptions are rebuilt from their message alone, so they keep their type
	''' for the caller but lose the inner exception. Any other error gets a prefix such as "Fehler
	''' im Dialog Baum (KeyCol: ID=17): " followed by the original message, and keeps the original
	''' as its inner exception.
	''' </summary>
	Public Function GetDialogInfoException(innerException As Exception) As Exception
		Dim text As String = ""
		Try
			Dim ex As Exception
			If TypeOf innerException Is InfoException Then
				ex = New InfoException(innerException.Message)
			ElseIf TypeOf innerException Is WarningException Then
				ex = New WarningException(innerException.Message)
			Else
				If DlgInfo IsNot Nothing Then
					text = String.Format("Fehler im Dialog {0} (KeyCol: {1}", DlgInfo.Tabelle, DlgInfo.Schluesselspalte)
					Try
						If MainGis IsNot Nothing Then
							Dim selName As String = GetSelectionNameMain()
							' The key value is queried from the main selection. Any failure here
							' is swallowed, so a broken lookup only shortens the text and never
							' hides the original error.
							Dim msk As String = DataGis.Table(selName).ExecuteScalar(String.Format("SELECT {0}.{1} FROM {2}", selName, DlgInfo.Schluesselspalte, selName), True)

							text = text & "=" & msk
						End If
					Catch ex1 As Exception
					End Try
					text = text & "): "
				End If

				text = text & innerException.Message

				ex = New Exception(text, innerException)
			End If

			GetDialogInfoException = ex
		Catch ex As Exception
			' If building the message fails, the original message is still wrapped, so the caller
			' always receives an exception.
			GetDialogInfoException = New Exception(innerException.Message, innerException)
		End Try
	End Function

#End Region

#Region "Links"

	''' <summary>
	''' A DialogNr above 0 gives the links from this dialog's table to that dialog's table.
	''' Otherwise a LinkID above 0 gives that link's chain. Otherwise the result is Nothing; a
	''' non-numeric entry makes Val return 0 and counts as absent.
	''' </summary>
	Public Function GetDialogBoxLinkInfo(ctlInfo As IGcfControlInfo) As LinkInfo()
		Dim dlgNr As Integer = CInt(Val(ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.DialogNr)))
		If dlgNr > 0 Then
			Dim stdDlgInfo As GcfDialogInfo = Gcf.GetDialogInfo(dlgNr)
			Dim linkInfo As LinkInfo() = Gcf.LinkBL.GetLinkInfos(DlgInfo.Tabelle, stdDlgInfo.Tabelle)

			Return linkInfo
		Else
			Dim linkDlgId As Integer = CInt(Val(ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.LinkID)))
			If linkDlgId > 0 Then
				Return Gcf.LinkBL.GetLinkInfos(linkDlgId, DlgInfo.Tabelle)
			Else
				Return Nothing
			End If

		End If

	End Function

#End Region

#Region "BaseBox"

	Private Function BaseBoxGetWhere(ctlinfo As GcfControlInfo) As String
		Return ctlinfo.Filter
	End Function

	''' <summary>
	''' Returns " columns direction " for an ORDER BY clause, or Nothing when no order is
	''' configured. For example, "Name DESC" gives the list "Name " with direction DESC and returns
	''' " Name  DESC ".
	''' </summary>
	Private Function BaseBoxGetOrderBy(ctlinfo As GcfControlInfo) As String
		Dim awOrderBy As String
		Dim awList As String = ""

		Dim retval As String = Nothing
		Dim orderString As String = ctlinfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.OrderBy)
		If orderString <> "" Then
			If orderString.EndsWithIC("ASC") Then
				awOrderBy = "ASC"
				awList = orderString.Remove(orderString.Length - 3)
			ElseIf orderString.EndsWithIC("DESC") Then
				awOrderBy = "DESC"
				awList = orderString.Remove(orderString.Length - 4)
			Else
				awOrderBy = ""
				awList = orderString
			End If

			' A bare "ASC" or "DESC" leaves the column list empty, so the sort falls back to the
			' first column of the linked dialog.
			If awList = "" Then
				' *** Keine Spaltenliste vorhanden, > per default 1. Spalte vom Link-Tab ermitteln!
				Dim nachTableName As String = ""
				Dim linkInfo As LinkInfo() = GetDialogBoxLinkInfo(ctlinfo)
				If linkInfo IsNot Nothing Then
					' The last entry of the link chain is the final target table, whose dialog
					' supplies the first column.
					nachTableName = linkInfo(linkInfo.Length - 1).NachTab
				End If

				' *** Info-Objekt beziehen
				Dim linkedDlgInfo As GcfDialogInfo = Gcf.GetDialogInfo(nachTableName)
				If linkedDlgInfo IsNot Nothing Then
					' *** Erste Spalte im Resultset ermitteln
					awList = linkedDlgInfo.ColList(0).Name
				End If
			End If
			retval = String.Format(" {0} {1} ", awList, awOrderBy)
		ElseIf ctlinfo.Funktion.ContainsIC("OrderBy") Then
			orderString = ctlinfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Tag)
			If orderString <> "" Then
				Dim awKey As String
				Dim ar As String() = orderString.Split(" "c)
				If ar.Length = 1 Then
					awKey = ar(0).Trim
					If Not awKey.IsEqual("ASC", True) AndAlso Not awKey.IsEqual("DESC", True) Then
						awList = awKey.Trim
						awKey = ""
					End If
				Else
					awList = ar(0).Trim
					awKey = ar(1).Trim.ToUpper
				End If

				retval = String.Format(" {0} {1} ", awList, awKey)
			End If
		End If

		Return retval

	End Function

#End Region

#Region "Map"

	Public Enum ShowInMapType
		CurrentRecord
		AllRecords
	End Enum

	''' <summary>
	''' For the current record, the graphic selection is used when a graphic table is configured.
	''' All records always start from the main selection.
	''' </summary>
	Public Sub ShowInMap(ByVal type As ShowInMapType)
		Dim selName As String
		Select Case type
			Case ShowInMapType.CurrentRecord
				If DlgInfo.Grafiktabelle = "" Then
					selName = GetSelectionNameCurrent()
				Else
					selName = GetSelectionNameCurrentGrafik()
				End If
			Case ShowInMapType.AllRecords
				' *** Haupt-Selection für Darstellung in der Karte
				selName = GetSelectionNameMain()
			Case Else
				Throw New InvalidOperationException(Res.ERR_0025)
		End Select

		' *** Selection erzeugen
		If DlgInfo.Grafiktabelle <> "" AndAlso type = ShowInMapType.AllRecords Then
			If DataGis.Table(DlgInfo.Grafiktabelle).Mappable Then
				Try
					' *** Temporäre Tabelle erzeugen
					DataGis.CreateTempTable(selName, "tmpShowInMap", Gcf.LinkBL.GetLinkInfos(DlgInfo.Tabelle, DlgInfo.Grafiktabelle))
					' *** MainSelection erzeugen
					DataGis.CreateSelectionMiFromTable("tmpShowInMap", DlgInfo.Grafiktabelle)
				Finally
					DataGis.Table("tmpShowInMap").Close()
				End Try
			Else
				' A graphic table that cannot be shown on a map ends the call silently, with no
				' message.
				Return
			End If
		Else
			' *** MainSelection erzeugen
			If DlgInfo.Grafiktabelle.IsEmpty Then
				DataGis.CreateSelectionMiFromTable(selName, DlgInfo.Tabelle)
			Else
				DataGis.CreateSelectionMiFromTable(selName, DlgInfo.Grafiktabelle)
			End If
			' Mappability is checked only after the selection is built, using the base table
			' behind the selection name.
			If Not DataGis.Table(SelectionNameManager.GetBaseTableName(selName)).Mappable Then Return
		End If

		' *** Selection in Karte zeigen
		If DataGis.Selection.RowCount > 0 Then
			ApplicationGis.ShowSelection(MapId, DlgInfo.MinZoom)
		Else
			Throw New InfoException(Res.WRN_0122)
		End If

	End Sub

	Public Sub ShowPlus()
		ApplicationGis.ShowPlus()
	End Sub

	Public Sub ShowMinus()
		ApplicationGis.ShowMinus()
	End Sub

#End Region

	''' <summary>
	''' Starts from the system dialog font and window text colour. A configured style replaces both
	''' only if its type is All or equals the requested type; otherwise the default stays.
	''' </summary>
	Public Function GetFontStyle(controlInfo As GcfControlInfo, type As GcfStyleInfo.DeveloperFontStyleType) As GcfStyleInfo.DeveloperFontStyle
		Dim retval As New GcfStyleInfo.DeveloperFontStyle() With {.Font = SystemFonts.DialogFont, .ForeColor = SystemColors.WindowText}

		If controlInfo.Style <> "" Then
			Dim styleInfo As GcfStyleInfo = Gcf.GetStyleInfo(controlInfo.Style)
			If styleInfo IsNot Nothing Then
				Dim style As GcfStyleInfo.DeveloperFontStyle = styleInfo.Style
				If style.Typ = GcfStyleInfo.DeveloperFontStyleType.All Then
					retval = style
				ElseIf style.Typ = type Then
					retval = style
				End If

			End If
		End If

		Return retval
	End Function

	Public Structure ControlInputMask
		Public InputMask As String
		Public DataType As Type
	End Structure

	Public Function GetInputMask(ctlInfo As GcfControlInfo) As ControlInputMask
		Return GetInputMask(ctlInfo.Format)
	End Function


	Public Function GetInputMask(inputString As String) As ControlInputMask

		Dim retval As New ControlInputMask

		' *** Format in Inputmask und Itemformat trennen: {0.00} 0.00
		Dim re As New RegularExpressions.Regex("{[0-9]{1,2}\.[0-9]}")
		' The pattern needs braces around one or two digits, a dot and exactly one digit, e.g.
		' "{78.2}".
		If re.IsMatch(inputString) Then

			' *** Item-Format trennen
			Dim l As String() = inputString.Split("}"c)
			' For "{78.2} EUR" the split gives left "{78.2" and right " EUR". The parts after the
			' "{" and the "." give "78.2" and decimal count 2.
			Dim left As String = l(0)
			Dim right As String = l(1)

			' *** InputMask Teil ermitteln
			' {78.2}
			l = left.Split("{"c)
			left = l(1)
			l = left.Split("."c)
			Dim lInt As Integer = CInt(l(1))

			' With decimals the type is Double, otherwise Int32; "{5.0}" gives Int32, but the mask
			' still uses the double form "{double:-5.0}".
			If lInt > 0 Then
				'  *** Dezimalstellen vorhanden, daher Typ Double ermitteln
				'  *** InputMask zusammensetzen: {double:- + 78 + .2}
				retval.DataType = Type.GetType("System.Double")
			Else
				retval.DataType = Type.GetType("System.Int32")
			End If

			retval.InputMask = "{double:-" & left & "}"

			' *** Format Teil übernehmen (Zahlenformat: z.B. EUR, €, % ...)
			If right.Trim <> "" Then
				' "{78.2} EUR" ends as "{double:-78.2} EUR". Without a match the mask is empty and
				' DataType stays Nothing.
				retval.InputMask &= " " & right.Trim
			End If
		Else
			' *** InputMask zurücksetzen
			retval.InputMask = ""
		End If

		Return retval

	End Function

#Region "Controlfunktionen"


	''' <summary>
	''' The type comes from the column definition of the current selection's table in the dataset.
	''' </summary>
	Friend Function GetColumnType(columnName As String) As Type
		Dim mainDt As DataTable = GetMainDataTable()
		Return mainDt.Columns(columnName).DataType
	End Function
	Private Function GetMainDataTable() As DataTable
		Return KarteiDataSet.Tables(GetSelectionNameCurrent())
	End Function


	Private Function GetCurrentValue(columnName As String) As String
		Dim retval As String = ""

		' A DBNull value returns an empty string rather than Nothing.
		If Not GetMainDataTable().Rows(0).IsNull(columnName) Then
			retval = ObjectExtensions.ConvertToString(GetMainDataTable().Rows(0)(columnName), "")
		End If

		Return retval
	End Function

	''' <summary>
	''' Joins the listed columns in order, e.g. "Memo1,Memo2" gives Memo1's text followed by
	''' Memo2's; null columns are skipped.
	''' </summary>
	Private Function GetCurrentMemoValue(columnNameList As String) As String
		Dim retval As String = ""

		Dim columnNames As String() = columnNameList.Split(","c)
		For Each columnName As String In columnNames
			If Not GetMainDataTable().Rows(0).IsNull(columnName) Then
				retval = retval & ObjectExtensions.ConvertToString(GetMainDataTable().Rows(0)(columnName), "")
			End If
		Next

		Return retval
	End Function

	''' <summary>
	''' An empty type selects the single-column path.
	''' </summary>
	Private Function SetCurrentValue(columnName As String, ByRef value As String, ByRef exceptionMessage As String) As String

		Return SetCurrentValue(columnName, value, exceptionMessage, "")

	End Function
	''' <summary>
	''' Writes the converted value into row 0 only when it differs, and returns the value now
	''' stored. For "MultiTextBox" the text is cut into 254-character chunks, one per listed column.
	''' With three columns and 600 characters the chunks are 0–253, 254–507 and 508–599. With 800
	''' characters the third chunk ends at 761 and the message reports 762 characters.
	''' </summary>
	Private Function SetCurrentValue(columnNameList As String, ByRef value As String, ByRef exceptionMessage As String, typ As String) As String

		Dim feldValue As String
		Dim columnName As String = Nothing
		Dim newValue As Object = Nothing
		Dim changed As Boolean
		Dim columnNames As String() = Nothing
		Dim values As String()
		Dim count As Integer
		Dim saveValue As Boolean = True
		' *** Für Kontrolle OK/NOK
		Dim msgException As String = ""

		Try
			Try
				' In read-only mode nothing is written, but the Finally block still returns the
				' stored value.
				If Not IsReadOnly Then
					If typ = "MultiTextBox" Then
						columnNames = columnNameList.Split(","c)
						count = columnNames.Length
						ReDim values(count)
						' *** restlicher String
						Dim restString As String = value
						For a As Integer = 0 To count - 1
							If a * 254 + 254 < restString.Length Then
								values(a) = restString.Substring(a * 254, 254)
							ElseIf Not restString.Length - 1 - (a * 254) < 0 Then
								values(a) = restString.Substring(a * 254)
							Else
								values(a) = ""
							End If
						Next

						' *** Kontrolle des Feldlimits
						If count * 254 < value.Length Then
							msgException = "Der Inhalt wurde auf " & count * 254 & " Zeichen verkürzt"
						End If
					Else
						ReDim columnNames(0)
						ReDim values(0)
						count = 1
						columnNames(0) = columnNameList
						values(0) = value
					End If

					Dim kartei As DataTable = GetMainDataTable()
					Dim valueChanged As Boolean = False
					For a As Integer = 0 To count - 1
						columnName = columnNames(a)
						' exceptionMessage is ByRef and reused for every column, so each column's
						' conversion message is appended to msgException straight after the call.
						newValue = CynoDor.Data.DataTools.ConvertValue(values(a), columnName, kartei, exceptionMessage)

						' *** Für Kontrolle OK/NOK
						msgException = msgException & exceptionMessage

						' A null cell that receives a non-empty value counts as a change. A null
						' cell that receives Nothing blocks saving. Setting an existing value to
						' DBNull marks changed but not valueChanged.
						If IsDBNull(kartei.Rows(0)(columnName)) Then
							If newValue IsNot Nothing AndAlso newValue.ToString <> "" Then
								changed = True
								valueChanged = True
							ElseIf newValue Is Nothing Then
								saveValue = False
							End If
						Else
							If newValue IsNot Nothing AndAlso newValue Is DBNull.Value Then
								changed = True
							Else
								If Not Object.Equals(kartei.Rows(0)(columnName), newValue) Then
									changed = True
									valueChanged = True
								End If
							End If
						End If
						' The chunk is replaced by the converted value's text, so the converted
						' form is what gets stored.
						If typ = "MultiTextBox" Then values(a) = newValue.ToString
					Next

					' *** wenn sich die werte oder eine wert nicht verändert hat, nicht gültig oder das gleichte ist warden immer nur die feldwerte übergeben aber keine änderung
					If valueChanged = False Then
						saveValue = False
					End If


					If changed Then
						If typ = "MultiTextBox" Then
							If saveValue Then
								For a As Integer = 0 To count - 1
									columnName = columnNames(a)
									kartei.Rows(0)(columnName) = values(a)
								Next
							End If
						Else
							' *** Datensatz geändert?
							If changed Then kartei.Rows(0)(columnName) = newValue
						End If
					End If
				End If

			Catch ex As Exception
				' The column name is added in front of the error message, so a caller can see
				' which column failed; the error is reported rather than thrown.
				exceptionMessage = columnName & ": " & ex.Message

				' *** Für Kontrolle OK/NOK
				msgException = msgException & exceptionMessage

			End Try

		Finally
			' *** Für Multi-Textbox

			If typ = "MultiTextBox" Then

				' The result is read back from the row, so the caller sees the stored and possibly
				' shortened text. Any multi-column messages get the prefix "Memofeld: ".
				feldValue = ""
				If msgException.Trim.Length > 0 Then
					exceptionMessage = "Memofeld: " & msgException
				End If
				For Each col As String In columnNameList.Split(","c)
					columnName = col
					feldValue = feldValue & GetCurrentValue(columnName)
				Next
			Else
				feldValue = GetCurrentValue(columnNameList)
			End If
		End Try

		Return feldValue

	End Function


#End Region

End Class
