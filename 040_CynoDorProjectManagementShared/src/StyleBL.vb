' Opens and closes a hidden, per-application style table whose name is the group's title-cased
' application name plus "_Styles". Open picks a reference table from the group and fills table
' parameters from it: a .tab file path for native tables, or connection and schema settings for
' database tables. It then lets CheckTable bring the database table to the expected column layout
' before opening it. Close rebuilds the same name and closes the table, so both methods must
' derive the name identically.
Imports CynoDor.Project.ManagementData
Imports CynoDor.Contracts.Gis.IGis
Imports CynoDor.[Shared].Strings
Imports CynoDor.[Shared].CopyData
Imports System.IO
Imports CynoDor.[Shared].EnumerableSupport
Imports CynoDor.[Shared].DataRow
Imports CynoDor.Extensions.ObjectSupport
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports CynoDor.Contracts.GisObject
Imports CynoDor.Project.ManagementData.DatabaseInfo
Imports CynoDor.Project.Management.[Shared].Extensions
Imports CynoDor.Contracts.Data.Extensions
Imports CynoDor.Contracts.Extensions
Imports CynoDor.Contracts.Gis

Public Class StyleBL
#Region "Open/Update/Close StyleTable"
	Public Shared Sub Open(grp As Group, user As User, dataGis As IGisData)
		Dim appName = grp.GetApplicationName(user)
		If appName.IsEmpty Then Exit Sub
		' Tables with a database path are preferred, then the first table; a group without tables
		' opens nothing.
		Dim tbl = (From t In grp.Table Where t.DatabasePath IsNot Nothing).FirstOrDefault
		If tbl.IsNull Then tbl = grp.Table.FirstOrDefault
		If tbl.IsNull Then Exit Sub

		Dim sTable = String.Concat(appName.ToTitleCase, "_Styles")
		Dim tableParams = New IGisData.ITable.TableParams With {.Name = sTable, .Hide = True, .CloseIfOpen = True}
		Dim tblType = tbl.Type
		Select Case tblType
			Case TableType.Native
				Dim fileName = tbl.GetFileName
				If fileName.IsEmpty Then
					Using projectDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
						' If the reference table has no file name of its own, the data store's
						' copy of the same table ID is asked for one.
						fileName = projectDataStore.GetTable(tbl.TableID).GetFileName
					End Using
				End If
				If fileName.IsNotEmpty Then
					' The style file is looked for beside the reference table's file first, then
					' in the group's library path; if neither exists, nothing is opened.
					fileName = IO.Path.Combine(IO.Path.GetDirectoryName(fileName), sTable & ".tab")
					If Not IO.File.Exists(fileName) Then fileName = IO.Path.Combine(grp.GetLibPath(user), sTable & ".tab")
					If Not IO.File.Exists(fileName) Then Exit Sub
					tableParams.TableType = TableType.Native
					tableParams.Path = fileName
				Else
					Exit Sub
				End If
			Case Else
				tableParams.TableType = tbl.Type
				tableParams.DbmsConnSettings = tbl.DatabasePath.ToDbSettings
				tableParams.DbmsTable = sTable
				tableParams.DbmsSchema = tbl.Schema
				If Not DatabaseInfo.TableExists(tableParams) Then Exit Sub
				tableParams.DbmsOpenType = IGisData.ITable.DbmsOpenType.Live
				' Database tables are opened live through a temporary .tab file under DbTabPath.
				tableParams.Path = IO.Path.Combine(ApplicationInfo.GetInfo.DbTabPath, $"tmpDB{sTable}.tab")
		End Select
		' Exceptions from the layout check propagate here, so a table that fails validation is
		' never opened.
		CheckTable(tableParams, tbl)
		dataGis.Table(tableParams.Name).OpenTable(tableParams)
	End Sub

	Private Shared Sub CheckTable(ByVal tableParams As IGisData.ITable.TableParams, ByVal tbl As Table)
		' Native and PostgreSQL tables are left as they are; only other database types are
		' checked, since the rebuild uses SQL Server statements.
		Select Case tbl.Type
			Case TableType.Native
			Case TableType.PostgreSQL
			Case Else
				CheckTableInDb(tableParams, tbl)
		End Select
	End Sub

	Private Shared Function CheckTableInDb(ByVal tableParams As IGisData.ITable.TableParams, ByVal tbl As Table) As Boolean
		ApplicationInfo.GetInfo.Debug.Write("CheckTableDB Begin", "StyleBl")
		Dim dbd = GetDb(tbl.DatabasePath, Nothing)
		dbd.DbSet.SetParameter("unicode", "false")
		Try
			Dim tiStyle = dbd.GetTableInfo(tableParams.Name, "")
			' This is the highest number left after stripping "Wert" and "Spalte" from the "Wert…"
			' column names; with columns Wert1 and WertSpalte3 it is 3, and with none it is 2.
			Dim colsVal = (From ci In tiStyle.ColumnInfos Where ci.ColumnName.StartsWith("Wert")
				Select a = New With {.ci = ci, .ciVal = ci.ColumnName.Replace("Wert", "").Replace("Spalte", "").ConvertTo(Of Int32)(0)}
				Where a.ci.ColumnName.StartsWith("Wert")
				Order By a.ciVal Descending
			).Select(Function(a) a.ciVal).FirstOrDefault(2)
			Dim sColQid = "MI_PRINX"
			Dim sColStyleId = "StyleID"
			' When MI_PRINX exists, StyleID must be present and unique; MI_PRINX is then dropped
			' from the existing column list, so it is neither compared nor copied.
			Dim tiIdCol = tiStyle.ColumnInfos.FirstOrDefault(Function(ci) ci.ColumnName.ToUpper = sColQid.ToUpper)
			If Not tiIdCol.IsNull Then
				If (From ci In tiStyle.ColumnInfos Where ci.ColumnName.ToUpper = sColStyleId.ToUpper).Any Then
					Dim dt = dbd.GetDataTable(tiStyle.TableName)
					Dim count = (From row In dt Where row.Field(Of Int32?)(sColStyleId).HasValue Select row.Field(Of Int32)(sColStyleId)).Distinct.Count
					' Example: with 5 rows holding 1, 2, 2, 3 and null, there are 3 distinct
					' values, fewer than 5 rows, so this throws.
					If count < dt.Rows.Count Then Throw New Exception($"Die Spalte {sColStyleId.Highlight} ist nicht eindeutig oder besitzt Null-Werte.")
					tiStyle.ColumnInfos.Remove(tiIdCol)
				Else
					Throw New Exception($"In der Tabelle {tiStyle.TableName.Highlight} fehlt die Spalte {sColStyleId.Highlight}")
				End If
			End If
			Dim tiTmp = Tables.DeveloperStyles.GetTabInfo(tableParams.Name, colsVal)
			' An update is needed if any expected column is missing, differs, or sits at another
			' position, or if more columns are expected than exist.
			Dim needUpdate = (From colInfo In tiTmp.ColumnInfos Let istColInfo = tiStyle.ColumnInfos.FirstOrDefault(Function(ci) ci.ColumnName.IsEqual(colInfo.ColumnName, True))
				Where Not (Not istColInfo.IsNull AndAlso istColInfo.Equals(colInfo)) OrElse istColInfo.Position <> colInfo.Position
			).Any OrElse (tiTmp.ColumnInfos.Count > tiStyle.ColumnInfos.Count)
			If Not needUpdate Then
				ApplicationInfo.GetInfo.Debug.Write("CheckTableDB End NoUpdate", "StyleBl")
				Return True
			End If
			ApplicationInfo.GetInfo.Debug.Write("CheckTableDB Begin Update", "StyleBl")
			' The rebuild creates Tmp_<name> with the expected layout. It copies the existing
			' columns under an exclusive lock with identity insert on, drops the original, renames
			' the copy, and ensures the primary key index.
			dbd.BeginTransaction()
			Dim newName = $"Tmp_{tableParams.Name}"
			Dim schema = tableParams.DbmsSchema
			tiTmp.TableName = newName
			tiTmp.TableSchema = schema
			dbd.CreateTable(tiTmp)
			Dim cols = tiStyle.ColumnInfos.Select(Function(ci) ci.ColumnName)
			dbd.ExecuteNonQuery($"ALTER TABLE {schema}.{newName} SET (LOCK_ESCALATION = TABLE)")
			dbd.ExecuteNonQuery($"SET IDENTITY_INSERT {schema}.{newName} ON")
			' Only the columns of the existing table are copied; columns that are new in the
			' layout are not filled by this insert.
			dbd.ExecuteNonQuery(String.Format("INSERT INTO {0}.{1} ({2}) SELECT {2} FROM {0}.{3} WITH (HOLDLOCK TABLOCKX)", schema, newName, cols.ToArray.Join(" ,"), tableParams.Name))
			dbd.ExecuteNonQuery($"SET IDENTITY_INSERT {schema}.{newName} OFF")
			dbd.DropTable(tableParams.Name, "")
			dbd.ExecuteNonQuery($"EXECUTE sp_rename N'{schema}.{newName}', N'{tableParams.Name}', 'OBJECT' ")
			If Not dbd.IndexExists(tiTmp.PrimaryKey) Then dbd.CreateIndex(tiTmp.PrimaryKey)
			dbd.CommitTransaction()
			ApplicationInfo.GetInfo.Debug.Write("CheckTableDB End Update", "StyleBl")
			Return False
		Catch ex As Exception
			' The error is rethrown wrapped with the table name, including the validation errors
			' raised above.
			dbd.RollbackTransaction()
			Throw New Exception($"Fehler beim Aktualisieren der Styletabelle {tableParams.Name.Highlight}", ex)
		End Try
	End Function
#End Region

	Public Shared Sub Close(grp As Group, user As User, dataGis As IGisData)
		Dim appName = grp.GetApplicationName(user)
		If appName.IsEmpty Then Exit Sub
		Dim sTable = String.Concat(appName.ToTitleCase, "_Styles")
		' The name is derived just as in Open, so the same table is closed.
		dataGis.Table(sTable).Close()
	End Sub
End Class
