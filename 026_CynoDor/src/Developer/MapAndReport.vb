' Exports the current dialog's browse tables, together with the address and group tables, into a
' temporary Access database, then adds link tables and an index catalogue to it. Export has
' KarteiBL build the browse tables and writes each selection under its base table name.
' CreateLinkTables then writes one table per usable LinkBox, DialogButton and DropTable control
' and gathers "table;field" pairs into a shared list. CreateIndizes adds key pairs from forward
' and control links, and CreateIndizesTable stores every pair in an "Indizes" table and indexes
' it. _browseTableNames is filled during Export and read by every later step, so Export must run
' first.
Imports System.IO
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data
Imports CynoDor.Data.Access
Imports CynoDor.Data.DataTools
Imports CynoDor.Extensions
Imports CynoDor.Shared.Tools

Namespace Developer
	Public Class MapAndReport
		Private ReadOnly _showAll As Boolean
		Private ReadOnly _karteiBl As KarteiBL
		Private _browseTableNames As List(Of KarteiBL.BrowseTable)
		Private ReadOnly _dataGis As IGisData

		''' <summary>
		''' Link keys equal to this marker are never added to the index list.
		''' </summary>
		Private Const ConstLinkInfoObject As String = "<Object>"

		Public Property DbPath As String

		Public Sub New(showAll As Boolean, karteiBL As KarteiBL)
			_showAll = showAll
			_karteiBl = karteiBL
			_dataGis = _karteiBl.DataGis
			' The file sits in the temp folder and is named after the dialog's table, so a table
			' "Baum" gives "Baum_Report.mdb".
			DbPath = Path.Combine(Path.GetTempPath, $"{_karteiBl.DlgInfo.Tabelle}_Report.mdb")
		End Sub

		Public Sub Export()
			' Deleting the old file first makes each export start from a fresh database instead of
			' adding to an earlier report.
			InOut.FileDelete(DbPath)
			' CreateBrowseTables fills _browseTableNames, which this loop, the link and index
			' steps and Clear all read.
			If _karteiBl.CreateBrowseTables("Report", _showAll, _browseTableNames) Then
				For Each bt In _browseTableNames
					_dataGis.Table(bt.SelName).Export2Mdb(DbPath, bt.BaseName)
					' Pending changes on the base table are rolled back and then committed, so the
					' export leaves no uncommitted edits behind.
					If _dataGis.Table(bt.BaseName).HasChanged Then
						_dataGis.Table(bt.BaseName).Rollback()
						' ReSharper disable once Mvvm.ViewServiceNeed
						_dataGis.Table(bt.BaseName).Commit()
					End If
				Next

			End If

			' Each of these tables is exported only if it opens, and it gets an English name in
			' the database.
			If _dataGis.Table("cfg_Adresse").Open Then
				_dataGis.Table("cfg_Adresse").Export2Mdb(DbPath, "Adresses")
			End If

			If _dataGis.Table("Gruppen").Open Then
				_dataGis.Table("Gruppen").Export2Mdb(DbPath, "Groups")
			End If
			Dim dBase As New AccDatabase(New AccSettings(DbPath))
			Dim indArr As New List(Of String)
			' Link tables are written before the indexes are built, because CREATE INDEX needs the
			' exported tables named in indArr.
			CreateLinkTables(indArr)
			CreateIndizes(dBase, indArr)
			Clear()
		End Sub

		Private Sub CreateLinkTables(ByRef indArr As List(Of String))
			Dim dlgInfos = _karteiBl.Gcf.GetDialogInfos

			For Each dlg In dlgInfos
				Dim dialog = dlg
				' Only dialogs whose table is one of the exported browse tables contribute link
				' tables.
				If _browseTableNames.Any(Function(tmpBt) tmpBt.BaseName = dialog.Tabelle) Then
					Dim linkBox = _karteiBl.Gcf.GetControlInfosByTyp(dlg.Id, "LinkBox")
					If linkBox.IsNotNull Then
						For i = 0 To linkBox.Length - 1
							Dim lnkInfo = _karteiBl.Gcf.LinkBL.GetLinkInfos(linkBox(i).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Tabelle), dlg.Tabelle)
							' A link is exported only when exactly one LinkInfo comes back;
							' ambiguous or missing links are skipped.
							If lnkInfo.IsNotNull AndAlso lnkInfo.Length = 1 Then
								Dim tmpBt As New KarteiBL.BrowseTable("", dlg.Tabelle)
								' ## tmp Tabelle ##
								_dataGis.CreateTempTable(tmpBt.SelName, "tmpLinktabelle", lnkInfo)
								' ## tmpBt  importieren
								indArr.AddUnique($"{lnkInfo(0).VonTab};{lnkInfo(0).VonTabKey}")
								' The index entry uses the same name as the exported table, so
								' with NachTab "Foto" and i = 0 both refer to "Foto_Linktabelle1".
								indArr.AddUnique($"{lnkInfo(0).NachTab}_Linktabelle{i + 1};{lnkInfo(0).NachTabKey}")
								_dataGis.Table("tmpLinktabelle").Export2Mdb(DbPath, $"{lnkInfo(0).NachTab}_Linktabelle{i + 1}")
								_dataGis.Table("tmpLinktabelle").Close()
							End If
						Next
					End If

					' DialogButton links are named from NachTab and VonTabKey, so NachTab "Foto"
					' with VonTabKey "ID" is exported as "Foto_ID".
					linkBox = _karteiBl.Gcf.GetControlInfosByTyp(dlg.Id, "DialogButton")
					If linkBox.IsNotNull Then
						For i = 0 To linkBox.Length - 1
							Dim lnkInfo = _karteiBl.Gcf.LinkBL.GetLinkInfos(linkBox(i).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Tabelle), dlg.Tabelle)
							If lnkInfo.IsNotNull AndAlso lnkInfo.Length = 1 Then
								Dim tmpBt As New KarteiBL.BrowseTable("", dlg.Tabelle)
								' ## tmp Tabelle ##
								_dataGis.CreateTempTable(tmpBt.SelName, "tmpDialogButton", lnkInfo)
								' ## tmpBt  importieren
								indArr.AddUnique($"{lnkInfo(0).VonTab};{lnkInfo(0).VonTabKey}")
								indArr.AddUnique($"{lnkInfo(0).NachTab}_{lnkInfo(0).VonTabKey};{lnkInfo(0).NachTabKey}")
								_dataGis.Table("tmpDialogButton").Export2Mdb(DbPath, $"{lnkInfo(0).NachTab}_{lnkInfo(0).VonTabKey}")
								_dataGis.Table("tmpDialogButton").Close()
							End If
						Next
					End If

					linkBox = _karteiBl.Gcf.GetControlInfosByTyp(dlg.Id, "DialogButton")
					If linkBox.IsNotNull Then
						For i = 0 To linkBox.Length - 1
							Dim lnkInfo = _karteiBl.Gcf.LinkBL.GetLinkInfos(linkBox(i).GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Tabelle), dlg.Tabelle)
							If lnkInfo.IsNotNull AndAlso lnkInfo.Length = 1 Then
								Dim tmpBt As New KarteiBL.BrowseTable("", dlg.Tabelle)
								' ## tmp Tabelle ##
								_dataGis.CreateTempTable(tmpBt.SelName, "tmpDialogButton", lnkInfo)
								' ## tmpBt  importieren
								indArr.AddUnique($"{lnkInfo(0).VonTab};{lnkInfo(0).VonTabKey}")
								indArr.AddUnique($"{lnkInfo(0).NachTab}_{lnkInfo(0).VonTabKey};{lnkInfo(0).NachTabKey}")
								_dataGis.Table("tmpDialogButton").Export2Mdb(DbPath, $"{lnkInfo(0).NachTab}_{lnkInfo(0).VonTabKey}")
								_dataGis.Table("tmpDialogButton").Close()
							End If
						Next
					End If

					' Each drop table is exported as "<LinkTabName>_LinkListe" and indexed on its
					' link key, while the dialog's own table is indexed on its main key column.
					Dim dropTable = _karteiBl.Gcf.GetControlInfosByTyp(dlg.Id, "DropTable")
					If dropTable.IsNotNull Then
						For Each dti In dropTable.Select(Function(ctlInfo) _karteiBl.GetDropTableInfo(ctlInfo))
							indArr.AddUnique($"{dti.LinkTabName}_LinkListe;{dti.LinkTabKeyColName}")
							indArr.AddUnique($"{dlg.Tabelle};{dti.MainTabKeyColName}")
							_dataGis.Table(dti.LinkTabName).Export2Mdb(DbPath, $"{dti.LinkTabName}_LinkListe")
						Next
					End If
				End If
			Next
		End Sub

		Private Sub CreateIndizes(dBase As IDatabase, ByRef indArr As List(Of String))
			' The dialog's key column is added to the list first, but only when one is configured.
			If _karteiBl.DlgInfo.Schluesselspalte.IsNotEmpty Then indArr.AddUnique($"{_karteiBl.DlgInfo.Tabelle};{_karteiBl.DlgInfo.Schluesselspalte}")


			For Each bTable In _browseTableNames
				For Each linkInfo As String In _karteiBl.Gcf.LinkBL.GetForwardLinkedTables(bTable.BaseName)
					Dim lnkInfos = _karteiBl.Gcf.LinkBL.GetForwardLinkInfos(bTable.BaseName, linkInfo)
					If lnkInfos.IsNotNull Then
						' np 1:1 nn geht nicht
						If lnkInfos.GetLength(0) <= 1 Then
							CreateIndizesPrepareArryList(lnkInfos, indArr)
						End If
					End If
				Next
			Next
			Dim linkInfos1 = New List(Of CynoDor.Contracts.Data.Tables.ILink.LinkInfo())
			' GetLinkInfoFromControls fills the list, and its Nothing entries are skipped below.
			_karteiBl.GetLinkInfoFromControls(linkInfos1)
			If linkInfos1.IsNotNull Then
				For Each linkInfo In linkInfos1.Where(Function(li) Not li Is Nothing)
					CreateIndizesPrepareArryList(linkInfo, indArr)
				Next
			End If


			If indArr.Count > 0 Then
				CreateIndizesTable(dBase, indArr)
			End If
		End Sub

		Private Sub CreateIndizesPrepareArryList(lnkInfos As IEnumerable(Of CynoDor.Contracts.Data.Tables.ILink.LinkInfo), ByRef indArr As List(Of String))
			For Each lnkInfo In lnkInfos
				' Keys that are empty, equal to the marker or belong to a spatial link give no
				' index entry.
				If lnkInfo.NachTabKey.IsNotEmpty AndAlso Not lnkInfo.NachTabKey = ConstLinkInfoObject AndAlso Not lnkInfo.IsSpatial Then indArr.AddUnique($"{lnkInfo.NachTab};{lnkInfo.NachTabKey}", False)
				If lnkInfo.VonTabKey.IsNotEmpty AndAlso Not lnkInfo.VonTabKey = ConstLinkInfoObject AndAlso Not lnkInfo.IsSpatial Then indArr.AddUnique($"{lnkInfo.VonTab};{lnkInfo.VonTabKey}", False)
			Next
		End Sub

		Private Sub CreateIndizesTable(dBase As IDatabase, indArr As IEnumerable(Of String))
			Dim ti = New TableInfo With {.TableName = "Indizes"}
			' ReSharper disable once UseObjectOrCollectionInitializer
			ti.ColumnInfos.Add(New ColumnInfo With {.ColumnName = "Tabelle", .ColumnSize = 50, .DataTypeFullName = GetType(String).FullName})
			' ReSharper disable once UseObjectOrCollectionInitializer
			ti.ColumnInfos.Add(New ColumnInfo With {.ColumnName = "IndexFeld", .ColumnSize = 50, .DataTypeFullName = GetType(String).FullName})
			dBase.CreateTable(ti)
			Dim sqlInd As String
			For Each i In indArr
				' Each entry has the form "table;field", so part 0 is the table and part 1 the
				' field.
				Dim tabFeld = i.Split(";"c)
				sqlInd = $"INSERT INTO [Indizes] (Tabelle, IndexFeld) VALUES ({dBase.Hq(tabFeld(0))}, {dBase.Hq(tabFeld(1))})"
				dBase.ExecuteNonQuery(sqlInd)
				' Doubling "]" escapes it inside bracketed Access names, so "a]b" becomes
				' "[a]]b]"; each index is named "ix_" plus the field.
				Dim tabName = tabFeld(0).Replace("]", "]]")
				Dim feldName = tabFeld(1).Replace("]", "]]")
				sqlInd = $"CREATE INDEX [ix_{feldName}] ON [{tabName}] ([{feldName}])"
				dBase.ExecuteNonQuery(sqlInd)
			Next

		End Sub

		''' <summary>
		''' Only the selection tables opened for the export are closed here; the base tables stay as
		''' they are.
		''' </summary>
		Private Sub Clear()
			For Each bt In _browseTableNames
				_dataGis.Table(bt.SelName).Close()
			Next
		End Sub

	End Class
End Namespace
