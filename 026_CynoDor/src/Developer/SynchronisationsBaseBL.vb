' Builds a tree of tables linked to a start table from the link configuration, then uses it to
' stamp an export job id into the SyncID column of the selected rows and of every row reached
' through those links. The public constructor fills shared lists and the GIS handle, and the
' private constructor reuses them while recursing down the links. MarkiereExportSelection copies
' the selection into a temp table and stamps it. It then walks the tree, building one temp table
' per link from the parent's temp table. GetSyncId reads the same key from a table's metadata, and
' CheckParentData reports child key values that have no parent row.
Namespace Global.CynoDor.Developer
	Public Class SynchronisationsBaseBL
		''' <summary>
		''' Key looked up in a table's metadata file by GetSyncId; it is the same text as the SyncID
		''' column name used in LinkedTables.
		''' </summary>
		Public Const ConstMetaKey As String = "SyncID"

		Public ReadOnly Property ImportProtokollFileName As String
			Get
				Return "ImportProtokoll.txt"
			End Get
		End Property

		Public Shared ReadOnly Property ColumAuftragsId As String
			Get
				Return LinkedTables.GetColNameAuftragsId
			End Get
		End Property

		Public ReadOnly Property ExportProtokollFilename As String
			Get
				Return "ExportProtokoll.txt"
			End Get
		End Property

		''' <summary>
		''' Returns 0 when the table name is empty, the table has no file path, or the stored value
		''' is blank after trimming; a non-numeric value makes Long.Parse throw.
		''' </summary>
		Public Shared Function GetSyncId(table As String, dataGis As Contracts.Gis.IGisData) As Long
			Dim syncId As Long = 0
			If String.IsNullOrEmpty(table) = False Then
				Dim filePath As String = dataGis.Table(table).FilePath
				If StringExtensions.IsNotEmpty(filePath) Then
					Dim metaData As New CynoDor.Gis.MI.MetaData(filePath)
					Dim value As String = metaData.GetValue(ConstMetaKey)
					value = value.Trim
					If value.Length > 0 Then syncId = Long.Parse(value)
				End If
			End If
			Return syncId
		End Function

		''' <summary>
		''' Only Base tables are walked further; the other two kinds are registered and end the
		''' recursion in Init.
		''' </summary>
		Protected Enum TableType As Byte
			Base = 0
			NachschlageTabelle = 1
			ImportOnly = 2
		End Enum

		''' <summary>
		''' TmpName is only filled by SetListAllBaseTables, as "Tmp_" followed by Name.
		''' </summary>
		Protected Structure TabellenInfo
			Friend Name As String
			Friend TmpName As String
			Friend TableType As TableType
		End Structure

		''' <summary>
		''' CheckParentData reads AliasTablename and writes InvalidIds and JoinCol for tables with
		''' orphaned entries.
		''' </summary>
		Protected Class ImportTableInfos
			Friend BaseTablename As String
			Friend AliasTablename As String
			Friend Columns As List(Of String)
			Friend InvalidIds As List(Of String)
			Friend JoinCol As String
		End Class


		''' <summary>
		''' Each instance is one Base table in the link tree and holds its outgoing links and one
		''' child instance per followed link.
		''' </summary>
		Protected Class LinkedTables
			Private Const ColAuftragsId As String = "SyncID"
			Private _baseTableName As String
			''' <summary>
			''' One array per followed link; Init only accepts links whose array has exactly one
			''' element.
			''' </summary>
			Private ReadOnly _linkInfos As New List(Of LinkInfoResultTable())
			Private ReadOnly _linkedTableList As New List(Of LinkedTables)
			''' <summary>
			''' Per-instance registry of tables seen at this level. SetListAllBaseTables merges
			''' these registries from the whole tree.
			''' </summary>
			Private ReadOnly _allTables As New Dictionary(Of String, TabellenInfo)
			''' <summary>
			''' The root gets 1 and each child gets its parent's value plus one; it stays 0 for a
			''' table whose Init exited early.
			''' </summary>
			Private _hierarchie As Integer
			Private _selectionTabName As String

			''' <summary>
			''' Shared fields are overwritten by every call of the public constructor and read by
			''' all child instances built during it.
			''' </summary>
			Private Shared _lookupTables As List(Of String)
			Private Shared _importOnlyTabList As List(Of String)
			Private Shared _noSyncTabList As List(Of String)
			Private Shared _dataGis As Contracts.Gis.IGisData
			''' <summary>
			''' Stack of ancestor table names during construction, used to stop the walk from
			''' looping back.
			''' </summary>
			Private Shared ReadOnly _pathTables As New List(Of String)

			Private Structure LinkInfoResultTable
				Public LinkInfo As Contracts.Data.Tables.ILink.LinkInfo
				Public TmpToTableName As String
				Public TmpFromTableName As String
				Public ToTabTabType As TableType
			End Structure

			''' <summary>
			''' Preloads import-only and lookup tables into the root registry. A name found in both
			''' lists, or a start table found in either list, makes Dictionary.Add throw.
			''' </summary>
			Friend Sub New(startTableName As String,
						   ByRef linkbl As CynoDor.Project.ManagementData.Config.Tables.GcfLink,
						   ByRef gis As Contracts.Gis.IGisData,
						   lookupTables As List(Of String),
						   importOnlyTabList As List(Of String),
						   noSyncTabListe As List(Of String))

				_dataGis = gis
				_lookupTables = lookupTables
				_noSyncTabList = noSyncTabListe
				_importOnlyTabList = importOnlyTabList
				_pathTables.Clear()


				For Each t As String In importOnlyTabList
					Dim info As New TabellenInfo
					info.TableType = TableType.ImportOnly
					info.Name = t
					_allTables.Add(t, info)
				Next

				For Each t As String In _lookupTables
					Dim info As New TabellenInfo
					info.TableType = TableType.NachschlageTabelle
					info.Name = t
					_allTables.Add(t, info)
				Next

				' Root level: no parent, hierarchy 0 becomes 1, and the selection temp table is
				' named "TmpExp_1".
				Call Init(startTableName, linkbl, "", 0, "TmpExp_1")
			End Sub


			''' <summary>
			''' Only the root can start an export. The selection is checked, copied into the root
			''' temp table and stamped, then the link tree is processed.
			''' </summary>
			Friend Function MarkiereExportSelection(ByRef msg As String, auftragsId As Integer) As Boolean
				If _hierarchie <> 1 Then Return False
				If CheckSelection(msg) = False Then Return False

				_dataGis.CreateTempTableFromSelection(_selectionTabName)

				If UpdateAuftragsID(_baseTableName, _selectionTabName, auftragsId, msg) = False Then Return False

				Return PrivateMarkiereExportSelection(auftragsId, msg)
			End Function


			''' <summary>
			''' The selection must be non-empty and must come from the start table, compared without
			''' case and surrounding spaces.
			''' </summary>
			Friend Function CheckSelection(ByRef msg As String) As Boolean
				If _dataGis.Selection.RowCount = 0 Then
					msg = CynoDor.Resources.Resources.WRN_0006
					Return False
				End If

				If StringExtensions.IsEqual(_dataGis.Selection.BaseTableName.Trim, _baseTableName.Trim, True) = False Then
					msg = String.Format(CynoDor.Resources.Resources.WRN_0061, _baseTableName)
					Return False
				End If

				Return True
			End Function


			Friend Shared ReadOnly Property GetColNameAuftragsId As String
				Get
					Return ColAuftragsId
				End Get
			End Property

			Private Sub New(tableName As String,
							ByRef linkbl As CynoDor.Project.ManagementData.Config.Tables.GcfLink,
							parentTable As String,
							parentHirarchie As Integer,
							prefParentSelName As String)

				Call Init(tableName, linkbl, parentTable, parentHirarchie, prefParentSelName)
			End Sub

			''' <summary>
			''' The table type is decided in a fixed order. Lookup membership is checked first, a
			''' no-sync table exits before it is registered, and import-only membership overrides
			''' lookup.
			''' </summary>
			Private Sub Init(currTableName As String,
							 ByRef linkbl As CynoDor.Project.ManagementData.Config.Tables.GcfLink,
							 parentTable As String,
							 parentHirarchie As Integer,
							 currTableSelName As String)

				Dim currTableType As TableType = TableType.Base
				If _lookupTables IsNot Nothing Then
					If _lookupTables.Contains(currTableName) = True Then currTableType = TableType.NachschlageTabelle
				End If

				If _noSyncTabList IsNot Nothing Then
					If _noSyncTabList.Contains(currTableName) = True Then Exit Sub
				End If


				If _importOnlyTabList IsNot Nothing Then
					If _importOnlyTabList.Contains(currTableName) = True Then currTableType = TableType.ImportOnly
				End If


				Dim tabInfo As New TabellenInfo
				tabInfo.Name = currTableName
				tabInfo.TableType = currTableType
				' Add throws if this instance already registered the name; each child instance
				' starts with an empty registry.
				_allTables.Add(currTableName, tabInfo)

				' Lookup and import-only tables become leaves: no links, no children, and
				' _hierarchie stays unset.
				If currTableType = TableType.NachschlageTabelle OrElse currTableType = TableType.ImportOnly Then
					Exit Sub
				End If


				_hierarchie = parentHirarchie + 1
				' Temp names extend the selection name with "_" and a counter. For example, root
				' "TmpExp_1" gives "TmpExp_1_1" and "TmpExp_1_2", and the first child's links
				' become "TmpExp_1_1_1".
				Dim selectionName As String = currTableSelName & "_"
				_selectionTabName = currTableSelName
				_baseTableName = currTableName

				Dim linkTables As ArrayList = linkbl.GetLinkedTables(_baseTableName)

				If linkTables Is Nothing Then Exit Sub

				parentTable = parentTable.Trim.ToUpper
				Dim i As Integer = 0

				For Each linkedTable As String In linkTables

					' A linked table found in the no-sync or import-only list gets no link entry
					' and no child here.
					Dim exportOnly As Boolean = False
					If _noSyncTabList IsNot Nothing Then
						If _noSyncTabList.Contains(linkedTable) = True Then exportOnly = True
					End If

					If _importOnlyTabList IsNot Nothing Then
						If _importOnlyTabList.Contains(linkedTable) = True Then exportOnly = True
					End If

					' The link back to the table this level came from, or to any table above it, is
					' skipped, so the walk does not return to an ancestor.
					If StringExtensions.IsEqual(parentTable, linkedTable.Trim, True) OrElse exportOnly = True OrElse _pathTables.Exists(Function(t) StringExtensions.IsEqual(t.Trim, linkedTable.Trim, True)) Then
						Continue For
					End If

					' Several link chains may exist between the two tables; each chain is an array
					' of single links.
					Dim linkInfos As List(Of Contracts.Data.Tables.ILink.LinkInfo()) = linkbl.GetLinkInfosList(_baseTableName, linkedTable)

					For Each linkInfo As Contracts.Data.Tables.ILink.LinkInfo() In linkInfos
						Dim count As Integer = linkInfo.Length - 1
						' count is Length - 1, so only chains of exactly one link (direct links)
						' are kept.
						If count <> 0 Then Continue For


						' The linked table's type is computed here. Import-only tables never reach
						' this point because they were skipped above.
						currTableType = TableType.Base
						If _lookupTables IsNot Nothing Then
							If _lookupTables.Contains(linkedTable) = True Then currTableType = TableType.NachschlageTabelle
						End If

						' Only the first link to a table registers it, reusing the tabInfo
						' variable.
						If _allTables.ContainsKey(linkedTable) = False Then
							tabInfo.Name = linkedTable
							tabInfo.TableType = currTableType
							_allTables.Add(linkedTable, tabInfo)
						End If

						Dim linkInfoResults(count) As LinkInfoResultTable

						' The counter runs across all linked tables of this level, so every temp
						' name at this level is distinct.
						i += 1
						Dim tmpToTabName As String = selectionName & i.ToString

						' The child's selection name equals this link's target temp table, so the
						' child's own links read from the rows found here.
						Dim tmpFromTabName As String = tmpToTabName

						linkInfoResults(0).TmpFromTableName = currTableSelName
						linkInfoResults(0).LinkInfo = linkInfo(0)
						linkInfoResults(0).TmpToTableName = tmpToTabName
						linkInfoResults(0).ToTabTabType = currTableType
						_linkInfos.Add(linkInfoResults)

						' The current table is pushed for the recursive build and popped
						' afterwards, so _pathTables holds only the ancestors of the level being
						' built.
						_pathTables.Add(currTableName)
						Dim nextTable As New LinkedTables(linkedTable, linkbl, currTableName, _hierarchie, tmpFromTabName)
						_pathTables.RemoveAt(_pathTables.Count - 1)
						_linkedTableList.Add(nextTable)

					Next
				Next


			End Sub


			''' <summary>
			''' For each link, builds the target temp table from the source temp table through the
			''' link and stamps the job id, then recurses into children. Links into lookup tables
			''' are skipped, so lookup rows are never stamped.
			''' </summary>
			Private Function PrivateMarkiereExportSelection(auftragsid As Integer, ByRef msg As String) As Boolean

				Dim tmpToName As String = ""
				Dim tmpFromName As String
				Dim isnOK As Boolean = True

				Try
					For Each infos As LinkInfoResultTable() In _linkInfos
						Dim count As Integer = infos.Length - 1
						Dim i As Integer
						For i = 0 To count
							Dim linkInfoResult As LinkInfoResultTable = infos(i)
							Dim linkInfo As Contracts.Data.Tables.ILink.LinkInfo = linkInfoResult.LinkInfo

							If linkInfoResult.ToTabTabType = TableType.NachschlageTabelle Then Continue For

							Dim tmpTableToname As String = linkInfoResult.TmpToTableName
							tmpFromName = linkInfoResult.TmpFromTableName

							' Within one chain, each link must start at the table where the
							' previous link ended, otherwise ERR_0090 is returned.
							If i > 0 Then
								If StringExtensions.IsEqual(linkInfo.VonTab.Trim, tmpToName, True) = False Then
									msg = CynoDor.Resources.Resources.ERR_0090
									isnOK = False
									Exit Try
								End If
							End If


							Dim toTable As String = linkInfo.NachTab
							tmpToName = toTable


							' The last argument is an empty condition string; the link array alone
							' defines which rows go into the target temp table.
							Dim tab As Contracts.Gis.IGisData.ITable = _dataGis.CreateTempTable(tmpFromName, tmpTableToname, linkInfo.ToNewArray, "")

							If tab.IsNull Then
								msg = CynoDor.Resources.Resources.ERR_0091
								isnOK = False
								Exit Try
							Else
								If UpdateAuftragsID(toTable, tmpTableToname, auftragsid, msg) = False Then
									isnOK = False
									Exit Try
								End If
							End If

						Next
					Next

					' Children run only after every link at this level succeeded, because their
					' source temp tables are created above.
					For Each child As LinkedTables In _linkedTableList
						If child.PrivateMarkiereExportSelection(auftragsid, msg) = False Then CloseExportQueryTabs() : isnOK = False : Exit For
					Next
				Finally
					' On a reported failure, the temp tables of this level and below are closed;
					' on success they stay open for the caller.
					If isnOK = False Then CloseExportQueryTabs()
				End Try

				Return isnOK
			End Function

			''' <summary>
			''' Refuses to stamp when any row already carries a different non-zero id. For example,
			''' with id 7 the check is "SyncID &lt;&gt; 0 and SyncID &lt;&gt; 7": rows holding 0 or
			''' 7 pass, and a row holding 5 yields WRN_0074 with the table name.
			''' </summary>
			Private Function UpdateAuftragsID(baseTable As String, tmptablename As String, auftragsid As Integer, ByRef msg As String) As Boolean
				' Any earlier check table with this fixed name is closed first, so the check below
				' is rebuilt from the current temp table.
				Dim tabexists As Contracts.Gis.IGisData.ITable = _dataGis.Table("TmpExportIDCheck")
				Try
					tabexists.Close()
					tabexists = _dataGis.CreateTempTable(tmptablename, tabexists.Name, ColAuftragsId & " <> 0 and " & ColAuftragsId & " <> " & auftragsid)

					If tabexists.IsNull Then
						msg = CynoDor.Resources.Resources.ERR_0092
						Return False
					End If

					If tabexists.Rows.Count > 0 Then
						msg = CynoDor.Resources.Resources.WRN_0074
						msg = String.Format(msg, baseTable)
						Return False
					End If

					tabexists.Close()
					' Writes the id into every row of the temp table.
					_dataGis.Table(tmptablename).Column(ColAuftragsId).UpdateWithValue(auftragsid.ToString)

					Return True
				Finally
					If tabexists IsNot Nothing Then tabexists.Close()
				End Try
			End Function


			''' <summary>
			''' Closes bottom-up: first the children, then this level's link temp tables, then its
			''' selection temp table.
			''' </summary>
			Friend Sub CloseExportQueryTabs()
				For Each child As LinkedTables In _linkedTableList
					child.CloseExportQueryTabs()
				Next

				For Each infos As LinkInfoResultTable() In _linkInfos
					Dim count As Integer = infos.Length - 1
					Dim i As Integer

					For i = 0 To count
						Dim tmpTableToname As String = infos(i).TmpToTableName
						_dataGis.Table(tmpTableToname).Close()
					Next
				Next

				_dataGis.Table(_selectionTabName).Close()
			End Sub


			''' <summary>
			''' Adds each table of this level and its descendants to the shared dictionary, keeping
			''' the first entry per name and setting TmpName to "Tmp_" followed by the name.
			''' </summary>
			Public Function SetListAllBaseTables(allBaseTablesAllEbenen As Dictionary(Of String, TabellenInfo)) As Boolean
				Dim tabs As ICollection = _allTables.Values

				Dim tabname As String
				Dim tabInfo As TabellenInfo


				For Each tabinf As TabellenInfo In tabs
					tabname = tabinf.Name
					If allBaseTablesAllEbenen.ContainsKey(tabname) = False Then
						tabInfo.TmpName = "Tmp_" & tabname
						tabInfo.Name = tabname
						tabInfo.TableType = tabinf.TableType
						allBaseTablesAllEbenen.Add(tabname, tabInfo)
					End If
				Next


				For Each child As LinkedTables In _linkedTableList
					If child.SetListAllBaseTables(allBaseTablesAllEbenen) = False Then Return False
				Next

				Return True
			End Function

			''' <summary>
			''' Checks only this level's links, without visiting children. tableNameList must hold
			''' both tables of every link.
			''' </summary>
			Public Function CheckParentData(tableNameList As Dictionary(Of String, ImportTableInfos), ByRef msg As String, ByRef logInfo As String, statusSetter As StatusSetterDelegate, miDataGis As CynoDor.Gis.MapInfo.Data) As Boolean
				Dim bd As New Text.StringBuilder
				Dim allOk As Boolean = True

				For Each linkInfoList As LinkInfoResultTable() In _linkInfos
					Dim count As Integer = linkInfoList.Length - 1
					Dim i As Integer

					For i = 0 To count
						Dim linkInfo As Contracts.Data.Tables.ILink.LinkInfo = linkInfoList(i).LinkInfo

						statusSetter.Invoke(String.Format("{1}Prüfe Datenbestand von {0} ...", linkInfo.NachTab, Environment.NewLine))

						' Any earlier result table with this name is closed before the select
						' writes into it again.
						miDataGis.Table("tmpParent").Close()
						miDataGis.Mido(String.Format("Select {0} From {1} where rowid into {2} Noselect ", linkInfo.VonTabKey, tableNameList(linkInfo.VonTab).AliasTablename, "tmpParent"))
						Dim tmpParent As Contracts.Gis.IGisData.ITable = miDataGis.Table("tmpParent")
						Dim parentItemIds As List(Of String) = tmpParent.GetDataTable.Rows.Cast(Of DataRow)().Select(Function(r) r.Item(linkInfo.VonTabKey).ToString).ToList

						miDataGis.Mido(String.Format("Select {0} From {1} where rowid into {2} Noselect ", linkInfo.NachTabKey, tableNameList(linkInfo.NachTab).AliasTablename, "tmpChild"))
						Dim tmpChild As Contracts.Gis.IGisData.ITable = miDataGis.Table("tmpChild")
						Dim childItemIds As List(Of String) = tmpChild.GetDataTable.Rows.Cast(Of DataRow)().Select(Function(r) r.Item(linkInfo.NachTabKey).ToString).ToList
						tmpChild.Close()
						tmpParent.Close()

						' Except compares the key strings exactly and returns distinct values. For
						' example, parent keys {1,2} and child keys {2,3,3} give {3}.
						Dim diff As List(Of String) = childItemIds.Except(parentItemIds).ToList

						If diff.Count > 0 Then
							tableNameList(linkInfo.NachTab).InvalidIds = diff
							tableNameList(linkInfo.NachTab).JoinCol = linkInfo.NachTabKey
							bd.Append(String.Format("Tabelle {0} besitzt Einträge, die sich auf folgende nicht vorhandenen Objekte der Tabelle {1} beziehen:{2}", linkInfo.NachTab, linkInfo.VonTab, Environment.NewLine))
							bd.Append(String.Format("{0}{1}", diff.Join(","), Environment.NewLine))

							allOk = False
						End If
					Next
				Next

				' msg is appended to, not replaced; logInfo is set only when orphaned entries were
				' found.
				If allOk = False Then
					msg &= String.Format("Verlinkte Tabellen besitzen Einträge, die sich auf nicht vorhandene Objekte beziehen.{0}", Environment.NewLine)
					logInfo = bd.ToString
				End If
				Return allOk
			End Function



		End Class


	End Class
End Namespace
