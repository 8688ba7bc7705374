Imports System.Collections.Generic
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Data.DataTools

Namespace Config.Tables
	''' <summary>
	''' Beschreibung der Tabelle "Link"
	''' </summary>
	Public Class GcfLink
		' Table name
		Public Const TableName As String = "Link"

		''' <summary>
		''' Each row links Tab1 to Tab2 through the key columns Link1 and Link2. Verbindung holds a
		''' LinkVerbindung name, and interlink holds a comma-separated list of link IDs that are
		''' resolved as a chain.
		''' </summary>
		Public Const ColId As String = "ID"
		Public Const ColTab1 As String = "Tab1"
		Friend Const ColLink1 As String = "Link1"
		Public Const ColTab2 As String = "Tab2"
		Friend Const ColLink2 As String = "Link2"
		Public Const ColVerbindung As String = "Verbindung"
		Friend Const ColInterlink As String = "interlink"
		Private Const ColLinktyp As String = "LinkTyp"
		Friend Const ColKeineLoeschweitergabe As String = "KeineLoeschWeitergabe"

		''' <summary>
		''' Every query builds its own DataView over this table, so the row filters set here never
		''' touch the table itself or each other.
		''' </summary>
		Private _LinkDataTable As DataTable

		''' <summary>
		''' Ermittelt die Tabelleninfos Spaltennamen, Indexposition der Spalte in der Tabelle, Datentyp, SpaltenLänge sowie Nullable
		''' </summary>
		Public Shared Function GetTabInfo() As TableInfo
			Dim tabinfo As New TableInfo With {.TableName = TableName}

			' ColId
			tabinfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColId, .DataTypeFullName = GetType(Integer).FullName})
			' ColTab1
			tabinfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColTab1, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
			' ColLink1
			tabinfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColLink1, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
			' ColTab2
			tabinfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColTab2, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
			' ColLink2
			tabinfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColLink2, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
			' ColVerbindung
			tabinfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColVerbindung, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
			' ColInterlink
			tabinfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColInterlink, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
			' ColLinktyp
			tabinfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColLinktyp, .DataTypeFullName = GetType(String).FullName, .ColumnSize = 50})
			' ColKeineLoeschweitergabe
			tabinfo.ColumnInfos.Add(New Global.CynoDor.Data.DataTools.ColumnInfo() With {.ColumnName = ColKeineLoeschweitergabe, .DataTypeFullName = GetType(Boolean).FullName})

			Return tabinfo
		End Function

		''' <summary>
		''' Klasse instanzieren
		''' </summary>
		''' <param name="dt">Eine DataTable mit dem Resultset</param>
		''' <remarks>Bei jeder Instanzierung muss eine neues ResultSet übergeben werden, da die Daten von einer Property unterschiedlich sein können!</remarks>
		Public Sub New(ByVal dt As DataTable)
			' The reference is stored as is, so later changes to dt show up in every query.
			_LinkDataTable = dt
		End Sub

		''' <summary>
		''' Das Dataset welches dieser Klasse übergeben wurde (unverändert!)
		''' </summary>
		Public ReadOnly Property LinkDataTable() As DataTable
			Get
				Return _LinkDataTable
			End Get
		End Property

		''' <summary>
		''' Gibt an, ob ein Link existiert
		''' </summary>
		''' <remarks>Die Reihenfolge der Tabellen ist gleichgültig!</remarks>
		Public Function LinkExists(ByVal vonTab As String, ByVal nachTab As String) As Boolean
			Dim linkDV As New DataView(LinkDataTable)
			' The filter matches the pair in both directions, so LinkExists("A","B") and
			' LinkExists("B","A") give the same result.
			Dim linkrow As String = String.Format("({0} = {1} AND {2} = {3}) OR ({4} = {5} AND {6} = {7})", ColTab1, CynoDor.Data.ADO.Tools.HQ(vonTab), ColTab2, CynoDor.Data.ADO.Tools.HQ(nachTab), ColTab1, CynoDor.Data.ADO.Tools.HQ(nachTab), ColTab2, CynoDor.Data.ADO.Tools.HQ(vonTab))
			linkDV.RowFilter = linkrow
			If linkDV.Count < 1 Then
				Return False
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Gibt an, ob ein Link existiert
		''' </summary>
		''' <remarks>Die Reihenfolge der Tabellen ist gleichgültig!</remarks>
		Public Function LinkExists(ByVal linkId As Integer, ByVal vonTab As String) As Boolean
			Dim linkDV As New DataView(LinkDataTable)
			' True only if the row with this ID has vonTab on either side. An unknown ID or a link
			' between two other tables gives False.
			Dim linkrow As String = String.Format("({0} = {1} AND {2} = {3}) OR ({4} = {5} AND {6} = {7})", ColId, linkId.ToString(), ColTab1, CynoDor.Data.ADO.Tools.HQ(vonTab), ColId, linkId.ToString(), ColTab2, CynoDor.Data.ADO.Tools.HQ(vonTab))
			linkDV.RowFilter = linkrow
			If linkDV.Count < 1 Then
				Return False
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Gibt die LinkID zurück
		''' </summary>
		Public Function GetLinkId(ByVal vonTab As String, ByVal nachTab As String) As Integer
			Dim dv As New DataView(LinkDataTable)
			' With several rows between the two tables, the ID of the first row in view order is
			' returned. 0 stands for no link and cannot be told apart from a row whose ID is 0.
			dv.RowFilter = String.Format("({0} = {1} AND {2} = {3}) OR ({4} = {5} AND {6} = {7})", ColTab1, CynoDor.Data.ADO.Tools.HQ(vonTab), ColTab2, CynoDor.Data.ADO.Tools.HQ(nachTab), ColTab1, CynoDor.Data.ADO.Tools.HQ(nachTab), ColTab2, CynoDor.Data.ADO.Tools.HQ(vonTab))

			' Keinen Link gefunden
			If dv.Count < 1 Then
				Return 0
			End If

			Return CType(dv(0)(ColId), Integer)
		End Function

		''' <summary>
		''' Ermittelt die LinkInfos, die die Verknüpfung zwischen diesen beiden Tabellen enthalten
		''' </summary>
		Public Function GetLinkInfos(ByVal vonTab As String, ByVal nachTab As String) As ILink.LinkInfo()
			Dim rowFilter As String = String.Format("({0} = {1} AND {2} = {3}) OR ({4} = {5} AND {6} = {7})", ColTab1, CynoDor.Data.ADO.Tools.HQ(vonTab), ColTab2, CynoDor.Data.ADO.Tools.HQ(nachTab), ColTab1, CynoDor.Data.ADO.Tools.HQ(nachTab), ColTab2, CynoDor.Data.ADO.Tools.HQ(vonTab))
			' Both directions match, and vonTab decides which side of the row becomes VonTab.
			Return GetLinkInfosMain(vonTab, rowFilter)
		End Function

		''' <summary>
		''' Holt die LinkInfo-Listen, die die Verknüpfung zwischen diesen beiden Tabellen enthalten
		''' </summary>
		Public Function GetLinkInfosList(ByVal vonTab As String, ByVal nachTab As String) As List(Of ILink.LinkInfo())
			Dim rowFilter As String = String.Format("({0} = {1} AND {2} = {3}) OR ({4} = {5} AND {6} = {7})", ColTab1, CynoDor.Data.ADO.Tools.HQ(vonTab), ColTab2, CynoDor.Data.ADO.Tools.HQ(nachTab), ColTab1, CynoDor.Data.ADO.Tools.HQ(nachTab), ColTab2, CynoDor.Data.ADO.Tools.HQ(vonTab))
			' One array per matching row, so parallel links between the same two tables are all
			' returned.
			Dim linkinfos As List(Of ILink.LinkInfo()) = GetLinkInfosMainGenericList(vonTab, rowFilter)
			Return linkinfos
		End Function

		''' <summary>
		''' Ermittelt die LinkInfos, die die Verknüpfung zwischen diesen beiden Tabellen enthalten, aber nur solche, bei denen von "vonTab" nach "nachTab" verlinkt wird
		''' </summary>
		Public Function GetForwardLinkInfos(ByVal vonTab As String, ByVal nachTab As String) As ILink.LinkInfo()
			Dim rowFilter As String = GetForwardLinkInfosFilter(vonTab, nachTab)
			Return GetLinkInfosMain(vonTab, rowFilter)
		End Function

		''' <summary>
		''' Holt die LinkInfo-Listen, die die Verknüpfung zwischen diesen beiden Tabellen enthalten, aber nur solche, bei denen von "vonTab" nach "nachTab" verlinkt wird
		''' </summary>
		Public Function GetForwardLinkInfosList(ByVal vonTab As String, ByVal nachTab As String) As List(Of ILink.LinkInfo())
			Dim rowFilter As String = GetForwardLinkInfosFilter(vonTab, nachTab)
			Return GetLinkInfosMainGenericList(vonTab, rowFilter)
		End Function

		Private Function GetForwardLinkInfosFilter(ByVal vonTab As String, ByVal nachTab As String) As String
			' Only rows stored with vonTab in Tab1 and nachTab in Tab2 match, and reverse rows are
			' left out.
			Dim rowFilter As String = String.Format("({0} = {1} AND {2} = {3})", ColTab1, CynoDor.Data.ADO.Tools.HQ(vonTab), ColTab2, CynoDor.Data.ADO.Tools.HQ(nachTab))
			Return rowFilter
		End Function

		''' <summary>
		''' Ermittelt die LinkInfos, die einen disntink bestimmten Link enthalten
		''' </summary>
		''' <param name="id">Die LinkID</param>
		''' <param name="vonTab">Die Gb-Tabelle der Id. Die Anderen ergeben sich aus dem Link</param>
		Public Function GetLinkInfos(ByVal id As Integer, ByVal vonTab As String) As ILink.LinkInfo()
			' The row is matched by ID alone. vonTab must be its Tab1 or Tab2, or
			' GetSingleLinkInfo throws.
			Return GetLinkInfosMain(vonTab, "ID=" & id)
		End Function

		''' <summary>
		''' Prüft ob eine Tabelle in der Tab1- oder Tab2-Spalte des Links auftritt und gibt dann ggf. eine Liste der beteiligten Gb-Tabellen zurück
		''' </summary>
		''' <param name="tblName">Die gesuchte Tabelle.</param>
		''' <returns>ArrayList, enthält die Gb-Tabellennamen (string)</returns>
		''' <remarks>Prüfung auch auf uppercase, da die System-Tabellen immer uppercase sind</remarks>
		Public Function GetLinkedTables(ByVal tblName As String) As ArrayList
			Return GetLinkedTables(tblName, False)
		End Function

		Public Function GetForwardLinkedTables(ByVal tblName As String) As System.Collections.ArrayList
			Return GetLinkedTables(tblName, True)
		End Function

		''' <summary>
		''' Nothing gives an empty list. Partner names are kept once each and sorted by name, not by
		''' row order.
		''' </summary>
		Private Function GetLinkedTables(ByVal tblName As String, ByVal forwardOnly As Boolean) As ArrayList
			Dim arrFromTab As ArrayList = New ArrayList()
			If (tblName Is Nothing) Then
				Return arrFromTab
			End If

			Dim linkDV As DataView = New DataView(LinkDataTable)
			Dim rowFilter As String = String.Format("{0}={1}", ColTab1, CynoDor.Data.ADO.Tools.HQ(tblName))
			If (Not (forwardOnly)) Then
				rowFilter = (rowFilter & " OR ")
				rowFilter = (rowFilter & String.Format("{0}={1}", ColTab2, CynoDor.Data.ADO.Tools.HQ(tblName)))
			End If
			linkDV.RowFilter = rowFilter
			Dim i As Integer
			For i = 0 To linkDV.Count - 1
				Dim y As String
				' When tblName stands in Tab1 the partner is Tab2, otherwise Tab1, so a row
				' linking tblName to itself yields tblName.
				If StringExtensions.IsEqual(DataRowExtensions.GetString(linkDV(i).Row, ColTab1), tblName, True) Then
					y = DataRowExtensions.GetString(linkDV(i).Row, ColTab2)
				Else
					y = DataRowExtensions.GetString(linkDV(i).Row, ColTab1)
				End If
				If (Not (arrFromTab.Contains(y))) Then
					arrFromTab.Add(y)
				End If
			Next i
			arrFromTab.Sort()
			Return arrFromTab
		End Function

		''' <summary>
		''' Holt alle Tabellen, die von dieser Tabelle weg verlinken
		''' </summary>
		''' <param name="tblName">Der Name der Tabelle, von der aus gesucht werden soll. Nur diese Tabelle darf auch einen Key aufweisen!</param>
		''' <param name="keyCol">Der Keycolumn in der Tabelle tblName, der in der Link-Tabelle auftauchen muss!</param>
		''' <returns>ArrayList, enthält die Gb-Tabellennamen (string)</returns>
		Public Function GetLinkedTables(ByVal tblName As String, ByVal keyCol As String) As ArrayList
			Dim singleLinkInfoList As List(Of ILink.LinkInfo) = New List(Of ILink.LinkInfo)
			Return GetLinkedTablesAndSingleLink(tblName, keyCol, singleLinkInfoList)
		End Function

		''' <summary>
		''' Holt alle Tabellen, die von dieser Tabelle weg verlinken
		''' </summary>
		''' <param name="tblName">Der Name der Tabelle, von der aus gesucht werden soll. Nur diese Tabelle darf auch einen Key aufweisen!</param>
		''' <param name="keyCol">Der Keycolumn in der Tabelle tblName, der in der Link-Tabelle auftauchen muss!</param>
		''' <param name="singleLinkInfoList">Exit! Parameter, liefert die Einzellinks, die in die Join-Verlinkung führen</param>
		Public Sub GetJoinLinkedTables(ByVal tblName As String, ByVal keyCol As String, ByRef singleLinkInfoList As List(Of ILink.LinkInfo))
			' The table list is dropped and only singleLinkInfoList is filled. Entries are
			' appended, and the caller's list is not cleared.
			GetLinkedTablesAndSingleLink(tblName, keyCol, singleLinkInfoList)
		End Sub

		''' <summary>
		''' Hauptprozedure
		''' </summary>
		''' <param name="tblName">Der Name der Tabelle, von der aus gesucht werden soll. Nur diese Tabelle darf auch einen Key aufweisen!</param>
		''' <param name="keyCol">Der Keycolumn in der Tabelle tblName, der in der Link-Tabelle auftauchen muss!</param>
		''' <param name="singleLinkInfoList">Exit! Parameter, liefert die Einzellinks, die in die Join-Verlinkung führen</param>
		''' <returns>ArrayList, enthält die Gb-Tabellennamen (string)</returns>
		Private Function GetLinkedTablesAndSingleLink(ByVal tblName As String, ByVal keyCol As String, ByRef singleLinkInfoList As List(Of ILink.LinkInfo)) As System.Collections.ArrayList
			Dim arrFromTab As ArrayList = New ArrayList()
			Dim singleLinkInfo As ILink.LinkInfo = New ILink.LinkInfo()
			Dim linkDV As DataView = New DataView(LinkDataTable)
			' Unlike the two-argument GetLinkedTables, Nothing here gives Nothing instead of an
			' empty list.
			If (tblName Is Nothing) Then
				Return Nothing
			End If

			Dim rowFilter As String = String.Format("Tab1={0}", CynoDor.Data.ADO.Tools.HQ(tblName))
			rowFilter = (rowFilter & " OR ")
			rowFilter = (rowFilter & String.Format("Tab2={0}", CynoDor.Data.ADO.Tools.HQ(tblName)))
			linkDV.RowFilter = rowFilter
			For i As Integer = 0 To (linkDV.Count - 1)

				' zu liefernder Linktabellenname
				Dim fromTab As String = Nothing
				singleLinkInfo = New ILink.LinkInfo()

				' These fields are set on every pass, but NachTabKey and NachTab are set only when
				' the row's key on the tblName side equals keyCol.
				singleLinkInfo.VonTab = tblName
				singleLinkInfo.VonTabKey = keyCol

				' Rows whose key on the tblName side is not keyCol leave fromTab as Nothing and
				' add nothing.
				If StringExtensions.IsEqual(linkDV(i).Row(ColTab1).ToString(), tblName, True) Then
					' dann muss Link2 als key auftauchen in tblName
					If StringExtensions.IsEqual((linkDV(i).Row(ColLink1).ToString().Trim()), keyCol.Trim(), True) Then
						fromTab = linkDV(i).Row(ColTab2).ToString()
						singleLinkInfo.NachTabKey = linkDV(i).Row(ColLink2).ToString()
					End If
				Else
					' dann muss Link1 als key auftauchen in tblName
					If StringExtensions.IsEqual((linkDV(i).Row(ColLink2).ToString().Trim()), keyCol.Trim(), True) Then
						fromTab = linkDV(i).Row(ColTab1).ToString()
						singleLinkInfo.NachTabKey = linkDV(i).Row(ColLink1).ToString()
					End If
				End If

				' Jetzt den Tabellennamen checken
				If fromTab IsNot Nothing Then
					If (Not (arrFromTab.Contains(fromTab))) Then
						arrFromTab.Add(fromTab)
					End If

					' ggf. Linkinfo hdazuholen
					If linkDV(i).Row(ColVerbindung) = ILink.LinkVerbindung.Einzellink.ToString() Then
						singleLinkInfo.NachTab = fromTab
						singleLinkInfoList.Add(singleLinkInfo)
					End If
				End If
			Next i
			' Sorting happens after collecting, so the table list order need not match the order
			' of singleLinkInfoList.
			arrFromTab.Sort()

			' Den Filter wieder zurücksetzen
			linkDV.RowFilter = ""

			Return arrFromTab
		End Function

		''' <summary>
		''' Holt alle literalen Verweisungen, also die Googlespalten, von denend die Tabelle abhängig ist
		''' </summary>
		''' <param name="tblName">Der Name der Tabelle</param>
		''' <returns>ArrayList, enthält die Googlespaltennamen (string)</returns>
		Public Function GetLinkCollist(ByVal tblName As String) As System.Collections.Generic.List(Of String)
			Dim arrFromCol As New List(Of String)

			arrFromCol.Clear()
			Dim linkDV As DataView = New DataView(LinkDataTable)
			If (tblName Is Nothing) Then
				' Nothing gives Nothing, not an empty list.
				Return Nothing
			End If
			Dim rowFilter As String = "Tab1=" & CynoDor.Data.ADO.Tools.HQ(tblName)
			rowFilter = rowFilter & " OR "
			rowFilter = rowFilter & "Tab2=" & CynoDor.Data.ADO.Tools.HQ(tblName)
			linkDV.RowFilter = rowFilter
			' The name is upper-cased only after the filter is set, for the row comparisons below.
			' Empty key columns are skipped and each column is kept once, in row order without
			' sorting.
			tblName = tblName.Trim().ToUpper()
			For i As Integer = 0 To (linkDV.Count - 1)
				If (StringExtensions.IsEqual((linkDV(i).Row(ColTab1).ToString().Trim()), tblName, True) = True) Then
					Dim col As String = linkDV(i).Row(ColLink1).ToString()
					If (col IsNot Nothing) AndAlso (col <> "") Then
						If Not arrFromCol.Contains(col) Then
							arrFromCol.Add(col)
						End If
					End If
				End If
				If (StringExtensions.IsEqual(linkDV(i).Row(ColTab2).ToString().Trim(), tblName, True) = True) Then
					Dim col As String = linkDV(i).Row(ColLink2).ToString()
					If (col IsNot Nothing) AndAlso (col <> "") Then
						If Not arrFromCol.Contains(col) Then
							arrFromCol.Add(col)
						End If
					End If
				End If
			Next i
			Return arrFromCol
		End Function

		Private Function GetLinkInfosMain(vonTab As String, rowFilter As String) As ILink.LinkInfo()
			Dim lLinkInfo As ILink.LinkInfo() = Nothing
			Dim dv As New DataView(LinkDataTable) With {.RowFilter = rowFilter}

			' Only the first matching row is used. No match falls through to the exception below,
			' so callers get an exception, never an empty array.
			If dv.Count > 0 Then
				Dim linkInfo As ILink.LinkInfo = Nothing
				Dim bRiVor As Boolean
				Dim interlinkListe As String = ""

				' Erster Versuch
				linkInfo = GetSingleLinkInfo(vonTab, dv(0).Row, bRiVor, interlinkListe)
				If linkInfo Is Nothing Then
					Throw New Exception(String.Format(Resources.Resources.ERR_0018, Environment.NewLine, TableName, rowFilter))
				End If
				' Element 0 is always the direct link, and the links of an interlink chain are
				' appended after it.
				ReDim lLinkInfo(0)
				lLinkInfo(0) = linkInfo

				' Fall die Verknüpfung über den Linksatz geht, muss nur das Feld interlink gecheckt werden
				' Und zwar so, dass genau auf diesen Feldinhalt gejoint wird
				If linkInfo.Verbindung = ILink.LinkVerbindung.VerbindungÜber Then
					If AddLinklisteInterlink(lLinkInfo, interlinkListe, bRiVor) = False Then
						' Nothing is returned only when the interlink chain could not be resolved.
						Return Nothing
					End If
				End If
			End If

			If lLinkInfo Is Nothing Then
				Throw New Exception(String.Format(Resources.Resources.ERR_0018, Environment.NewLine, TableName, rowFilter))
			End If

			Return lLinkInfo
		End Function

		''' <summary>
		''' Unlike GetLinkInfosMain, no matching row gives an empty list instead of an exception.
		''' One failing chain makes the whole result Nothing.
		''' </summary>
		Private Function GetLinkInfosMainGenericList(vonTab As String, rowFilter As String) As Generic.List(Of ILink.LinkInfo())
			Dim lLinkInfoList As New Generic.List(Of ILink.LinkInfo())
			Dim dv As New DataView(LinkDataTable) With {.RowFilter = rowFilter}

			If dv.Count > 0 Then
				For Each drv As DataRowView In dv
					Dim lLinkInfo As ILink.LinkInfo() = Nothing
					Dim linkInfo As ILink.LinkInfo = Nothing
					Dim bRiVor As Boolean
					Dim interlinkListe As String = ""

					' Erster Versuch
					Dim i As Integer = 0

					ReDim lLinkInfo(i)

					lLinkInfo(i) = GetSingleLinkInfo(vonTab, drv.Row, bRiVor, interlinkListe)
					If lLinkInfo(i).Verbindung = ILink.LinkVerbindung.VerbindungÜber Then
						If AddLinklisteInterlink(lLinkInfo, interlinkListe, bRiVor) = False Then
							Return Nothing
						End If
					End If

					If lLinkInfo Is Nothing Then
						Throw New Exception(String.Format(Resources.Resources.ERR_0018, Environment.NewLine, TableName, rowFilter))
					End If

					lLinkInfoList.Add(lLinkInfo)
				Next
			End If

			If lLinkInfoList Is Nothing Then
				Throw New Exception(String.Format(Resources.Resources.ERR_0018, Environment.NewLine, TableName, rowFilter))
			End If

			Return lLinkInfoList
		End Function

		''' <summary>
		''' riVor is True when the row is stored in the asked direction (vonTab in Tab1) and False
		''' when it is read in reverse. interlinkListe is filled only for VerbindungÜber.
		''' </summary>
		Private Function GetSingleLinkInfo(vonTab As String, dr As DataRow, ByRef riVor As Boolean, ByRef interlinkListe As String) As ILink.LinkInfo
			interlinkListe = ""

			Dim prmVerbindung As String = GetTrimmedRecValueS(dr, ColVerbindung)

			' Feststellen, welcher Typ es ist
			Dim linkVerb As ILink.LinkVerbindung
			Try
				' Parse ignores case. A text that is no LinkVerbindung name becomes an
				' InvalidExpressionException that lists the allowed names.
				linkVerb = [Enum].Parse(linkVerb.GetType(), prmVerbindung, True)
			Catch ex As Exception
				Throw New InvalidExpressionException(String.Format(Resources.Resources.ERR_0041, prmVerbindung, ILink.LinkVerbindung.ÜberTab.ToString(), ILink.LinkVerbindung.VerbindungÜber.ToString(), ILink.LinkVerbindung.ExterneVerknüpfung.ToString(), ILink.LinkVerbindung.Verknüpfungsverweis.ToString(), ILink.LinkVerbindung.Rating.ToString(), ILink.LinkVerbindung.List.ToString(), ILink.LinkVerbindung.Einzellink.ToString()))
			End Try

			' ggf. Interlink-Liste ermitteln
			If linkVerb = ILink.LinkVerbindung.VerbindungÜber Then
				interlinkListe = GetTrimmedRecValueS(dr, ColInterlink)
			End If

			' Den Link ermitteln
			Dim linkInfo As ILink.LinkInfo
			' Tab1 is tested first, so a row with vonTab on both sides is always read forwards.
			' Both tests compare the trimmed value exactly.
			If GetTrimmedRecValueS(dr, ColTab1) = vonTab Then
				linkInfo = New ILink.LinkInfo() With {
					.Verbindung = linkVerb,
					.Id = GetRecValueI(dr, ColId),
					.VonTab = GetTrimmedRecValueS(dr, ColTab1),
					.VonTabKey = GetTrimmedRecValueS(dr, ColLink1),
					.NachTab = GetTrimmedRecValueS(dr, ColTab2),
					.NachTabKey = GetTrimmedRecValueS(dr, ColLink2),
					.LinkTyp = GetTrimmedRecValueS(dr, ColLinktyp),
					.KeineLoeschWeitergabe = GetRecValueB(dr, ColKeineLoeschweitergabe)
				}
				riVor = True
			ElseIf GetTrimmedRecValueS(dr, ColTab2) = vonTab Then
				' Read in reverse, the sides swap: VonTab and VonTabKey come from Tab2 and Link2,
				' NachTab and NachTabKey from Tab1 and Link1.
				linkInfo = New ILink.LinkInfo() With {
					.Verbindung = linkVerb,
					.Id = GetRecValueI(dr, ColId),
					.VonTab = GetTrimmedRecValueS(dr, ColTab2),
					.VonTabKey = GetTrimmedRecValueS(dr, ColLink2),
					.NachTab = GetTrimmedRecValueS(dr, ColTab1),
					.NachTabKey = GetTrimmedRecValueS(dr, ColLink1),
					.LinkTyp = GetTrimmedRecValueS(dr, ColLinktyp),
					.KeineLoeschWeitergabe = True
				}
				riVor = False
			Else
				Throw New Exception(String.Format(Resources.Resources.ERR_0042, vonTab, dr(ColId).ToString()))
			End If

			If riVor = True Then
				Return linkInfo
			End If

			' Verbindungen über Liste beachten
			If linkInfo.Verbindung = ILink.LinkVerbindung.List Then
				linkInfo.Verbindung = ILink.LinkVerbindung.Einzellink
			ElseIf linkInfo.Verbindung = ILink.LinkVerbindung.Einzellink Then
				linkInfo.Verbindung = ILink.LinkVerbindung.List
			End If

			Return linkInfo
		End Function

		''' <summary>
		''' Hängt die Infos aus der Interlinkliste an die LinkInfo
		''' </summary>
		''' <remarks>Es wird aber nicht geprüft ob die Felder überhaupt in den betroffenen Tabellen existieren. Dies muss die aufrufende Proz schon machen!</remarks>
		Private Function AddLinklisteInterlink(ByRef lLinkInfo As ILink.LinkInfo(), interlinkListe As String, riVor As Boolean) As Boolean
			Dim i, strt, ende, inkr As Integer
			Dim bRiVor As Boolean

			Dim lIntLIdx() As String = interlinkListe.Split(","c)
			If ObjectExtensions.IsNull(lIntLIdx) Then
				' Soll eigentlich nicht sein, denn diese Liste hat mehr als nur 1 Element
				Return False
			End If

			Dim upper As Integer = UBound(lIntLIdx)
			Dim lu As Integer = lLinkInfo.Length - 1
			Dim finalNachTab = lLinkInfo(lu).NachTab

			' Forward rows walk the ID list from first to last and reverse rows from last to
			' first. For example, interlink "12,15,20" is resolved as 12, 15, 20 forwards and as
			' 20, 15, 12 in reverse.
			If riVor Then
				strt = 0
				ende = upper
				inkr = +1
			Else
				strt = upper
				ende = 0
				inkr = -1
			End If

			upper = UBound(lLinkInfo) - 1
			' The chain starts at the VonTab of the last entry. Each further link is read from the
			' table where the previous one ended, which sets its direction.
			Dim nachTab As String = lLinkInfo(upper + 1).VonTab

			' Vorwärtsbehandlung der Interlink-Listee
			For i = strt To ende Step inkr
				Dim dv As DataView = New DataView(LinkDataTable)
				dv.RowFilter = "ID = " & lIntLIdx(i)
				Dim interlinkListeNeu As String = ""
				' Every ID in the interlink list must be a row of this table, since dv(0) is read
				' without a count check.
				Dim singleLinkInfo As ILink.LinkInfo = GetSingleLinkInfo(nachTab, dv(0).Row, bRiVor, interlinkListeNeu)
				If IsNothing(singleLinkInfo) Then
					Return False
				End If

				' singleLinkInfo eintragen
				upper = upper + 1
				ReDim Preserve lLinkInfo(upper)
				lLinkInfo(upper) = singleLinkInfo

				' A nested VerbindungÜber link is expanded in place by recursion, so upper is read
				' again because the array has grown.
				If singleLinkInfo.Verbindung = ILink.LinkVerbindung.VerbindungÜber Then
					' ggf. nochmals rekursiv durch diese Funktion durch
					If AddLinklisteInterlink(lLinkInfo, interlinkListeNeu, bRiVor) = False Then
						Return False
					End If
					upper = UBound(lLinkInfo)
				End If

				nachTab = lLinkInfo(upper).NachTab
			Next

			upper = UBound(lLinkInfo)
			' The resolved chain must end at the NachTab of the direct link, otherwise an
			' exception is thrown instead of returning False.
			If lLinkInfo(upper).NachTab <> finalNachTab Then
				Dim errMsg As String = Resources.Resources.ERR_0043
				errMsg = String.Format(errMsg, finalNachTab)
				Throw New Exception(errMsg)
			End If

			Return True
		End Function

	End Class

End Namespace
