' Loads macros from the project management data store and turns them into GIS commands.
' GetMacroText and ExecuteMacro by id each open a short-lived MacroBL, load the macro with its
' table relation and hand it to the Macro overloads. Those overloads branch on FilePath: without
' one they use Text (or build a MultiSql description), and with one they read the file, wrap an
' .mbx path in a Run Application command, or start the file. Text execution then dispatches on the
' macro type to MiDo calls. RunMacro instead passes the macro id and type to the GIS through a
' hidden temporary table and a menu command, and ExecuteAutoStartMacro calls it for each
' auto-start macro of the given groups.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml.Linq
Imports System.Xml.Serialization
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Gis
Imports CynoDor.Data.SqlServer
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.[Shared].Extensions
Imports CynoDor.Project.Management.[Shared].Serializer
Imports CynoDor.Project.ManagementData
Imports CynoDor.[Shared].[Error]
Imports CynoDor.[Shared].Tools

Public Class MacroBL
	Inherits BaseBL

	Public Sub New(ByVal pm As CynoDor_ProjektManagementDataStore)
		MyBase.New(pm)
	End Sub

	''' <summary>
	''' Returns Nothing when no macro has the id; the relation's tables are not loaded here.
	''' </summary>
	Public Function GetMacro(ByVal macroId As Guid) As Macro
		Return DataStore.Macro.FirstOrDefault(Function(m) m.MacroID = macroId)
	End Function

	''' <summary>
	''' Eager-loads both tables of the relation, so GetMacroText can read their DisplayName without
	''' further queries.
	''' </summary>
	Public Function GetMacroWithTableRelation(ByVal macroId As Guid) As Macro
		Return DataStore.Macro.Include(Function(m) m.TableRelation.SourceTable) _
			.Include(Function(m) m.TableRelation.DestinationTable) _
			.FirstOrDefault(Function(m) m.MacroID = macroId)
	End Function

	''' <summary>
	''' macroId must be a Guid string, because New Guid throws on a malformed one; a missing macro
	''' gives Nothing.
	''' </summary>
	Public Shared Function GetMacroText(ByVal macroId As String, ByVal appGis As CynoDor.Contracts.Gis.IGisApplication) As String
		Using db As New MacroBL(ApplicationInfo.GetInfo.ProjektManagementDataStore)
			Dim macro = db.GetMacroWithTableRelation(New Guid(macroId))
			If Not macro Is Nothing Then
				Return GetMacroText(macro, appGis)
			End If
		End Using

		Return Nothing
	End Function

	Public Shared Function GetMacroText(ByVal macro As Macro, ByVal appGis As CynoDor.Contracts.Gis.IGisApplication) As String
		' The FilePath reference must be loaded before the Nothing test below, or a stored path
		' would be missed.
		macro.FilePathReference.LazyLoad()

		If macro.FilePath Is Nothing Then
			If macro.Type = MacroTypeEnum.MultiSql Then
				' A missing relation or a missing table on either side gives an empty string
				' rather than a partial description.
				If macro.TableRelation.IsNull OrElse macro.TableRelation.SourceTable.IsNull OrElse macro.TableRelation.DestinationTable.IsNull Then
					Return ""
				End If

				Dim multiSqlData = MultiSQL(macro)
				' The result holds five semicolon-separated fields: source table, source column,
				' destination table, destination column and dialog width, e.g.
				' "Parcels;ID;Owners;ParcelID;400".
				Dim resultString As New StringBuilder()

				resultString.Append(macro.TableRelation.SourceTable.DisplayName & ";")
				resultString.Append(macro.TableRelation.SourceColumn & ";")

				' A "base" relation leaves both destination fields empty, e.g. "Parcels;ID;;;400".
				If macro.TableRelation.RelationType.IsEqual("base", True) Then
					resultString.Append("" & ";")
					resultString.Append("" & ";")
				Else
					resultString.Append(macro.TableRelation.DestinationTable.DisplayName & ";")
					resultString.Append(macro.TableRelation.DestinationColumn & ";")
				End If
				' A missing dialog width is written as 0.
				resultString.Append(multiSqlData.DialogWidth.GetValueOrDefault())

				Return resultString.ToString
			End If

			Return macro.Text
		Else
			'#Region "File aus Projekt heraus geoefffet"
			Dim fn As String = macro.FilePath.GetFullName(macro.Text)

			Dim extension As String = Path.GetExtension(fn).ToLower
			Select Case extension
				Case ".txt", ".macro", ".theme", ".style", ".view"
					' Text files are read with the Windows-1252 code page.
					Return File.ReadAllText(fn, System.Text.Encoding.GetEncoding(1252))
				Case ".mbx"
					' For .mbx the file content is not read; the returned command runs the file by
					' its quoted path.
					Dim macroText = String.Format("Run Application {0}", appGis.HandleQuotes(fn))
					Return macroText
				Case Else
					' Any other file is executed at once and an empty string is returned, so this
					' call has a side effect.
					ExecuteMacro(macro, appGis)
					Return ""
			End Select

			'#End Region

		End If

	End Function

	''' <summary>
	''' Unlike GetMacroText, a missing macro raises a WarningException here instead of returning
	''' quietly.
	''' </summary>
	Public Shared Sub ExecuteMacro(ByVal macroId As String, ByVal appGis As CynoDor.Contracts.Gis.IGisApplication)
		Using db As New MacroBL(ApplicationInfo.GetInfo.ProjektManagementDataStore)
			Dim macro = db.GetMacroWithTableRelation(New Guid(macroId))
			If macro Is Nothing Then
				Throw New WarningException("Das ausgewählte Makro existiert nicht mehr.")
			End If

			ExecuteMacro(macro, appGis)
		End Using
	End Sub

	''' <summary>
	''' Follows the same branching as GetMacroText, but runs the text with the macro's Type, which
	''' must have a value; other files are opened through Process.Start.
	''' </summary>
	Private Shared Sub ExecuteMacro(ByVal macro As Macro, ByVal appGis As CynoDor.Contracts.Gis.IGisApplication)

		macro.FilePathReference.LazyLoad()

		If macro.FilePath Is Nothing Then

			ExecuteMacro(macro.Text, CType(macro.Type.Value, MacroTypeEnum), appGis)

		Else
			'#Region "File aus Projekt heraus geoefffet"
			Dim fn As String = macro.FilePath.GetFullName(macro.Text)

			Dim extension As String = Path.GetExtension(fn).ToLower
			Select Case extension
				Case ".txt", ".macro", ".theme", ".style", ".view"
					Dim macroText As String = File.ReadAllText(fn, System.Text.Encoding.GetEncoding(1252))
					ExecuteMacro(macroText, CType(macro.Type.Value, MacroTypeEnum), appGis)
				Case ".mbx"
					Dim macroText = String.Format("Run Application {0}", appGis.HandleQuotes(fn))
					ExecuteMacro(macroText, CType(macro.Type.Value, MacroTypeEnum), appGis)
				Case Else
					System.Diagnostics.Process.Start(fn)
			End Select

			'#End Region

		End If

	End Sub

	Private Shared Sub ExecuteMacro(ByVal macroText As String, ByVal type As MacroTypeEnum, ByVal appGis As CynoDor.Contracts.Gis.IGisApplication)

		Dim miAppGis = appGis.ToMiAppGis
		Select Case type
			Case MacroTypeEnum.Macro
				Try
					' A value read from the front window before the macro is sent back in a Set
					' statement after it; any failure is only logged.
					Dim frontWindowId = miAppGis.MiEval("Mapperinfo(FrontWindow(),22)", True)
					miAppGis.MiDo(macroText, True)
					miAppGis.MiDo($"Set {frontWindowId}", True)
				Catch ex As Exception
					ApplicationInfo.GetInfo.Protocol.Write(ex)
				End Try
			Case MacroTypeEnum.LayerStyle

				If macroText Is Nothing OrElse String.IsNullOrEmpty(macroText) Then
					Throw New WarningException("Die ausgewählte Darstellung ist leer.")
				End If

				Try
					' The text is XML whose Table elements carry a Name attribute and a style
					' clause, e.g. <Table Name="Roads">Pen (1,2,0)</Table> gives "Set Map Layer
					' Roads Alpha 255 Pen (1,2,0)".
					Dim xDoc = XDocument.Parse(macroText)
					Dim tables = (From e In xDoc.Descendants("Table")
								  Select e).ToList

					For Each t In tables
						' A failing table is logged and the remaining tables are still applied.
						Try

							Dim tableName = t.@Name
							Dim value = t.Value.Trim()
							Dim macro = $"Set Map Layer {tableName} Alpha 255 {value}"
							miAppGis.MiDo(macro, True)

						Catch ex As Exception
							ApplicationInfo.GetInfo.Protocol.Write(ex)
						End Try
					Next

				Catch ex As Exception
					' Parse failures become this warning, and the original exception is not passed
					' on.
					Throw New WarningException("Die ausgewählte Darstellung ist ungültig.")
				End Try

			Case Else
				Try
					' All other types are sent as one command, and errors are logged, not raised.
					miAppGis.MiDo(macroText, True)
				Catch ex As Exception
					ApplicationInfo.GetInfo.Protocol.Write(ex)
				End Try
		End Select

	End Sub

	Public Shared Sub RunMacro(ByVal macro As Macro, ByVal mainGis As CynoDor.Contracts.Gis.IGisMain)
		Try
			' The macro is handed to the GIS as a hidden single-row table with MacroID as text (at
			' most 40 characters) and Type; menu command 30299 is run while the table is open.
			Dim table As New DataTable("MacroTemp")
			table.DefaultView.AllowEdit = False
			table.Columns.Add(New DataColumn("MacroID", GetType(String)) With {.MaxLength = 40})
			table.Columns.Add(New DataColumn("Type", GetType(Integer)))

			Dim row As DataRow = table.NewRow
			row("MacroID") = macro.MacroID
			row("Type") = macro.Type

			table.Rows.Add(row)

			mainGis.GisData.ToMiDataGis.AddTable(table, New IGisData.ITable.TableParams() With {.Hide = True})

			mainGis.GisApplication.RunMenuCommand(30299)

		Finally
			' Runs whether or not the menu command fails, so the temporary table is closed.
			mainGis.GisData.Table("MacroTemp").Close()

		End Try

	End Sub

	Public Shared Sub ExecuteAutoStartMacro(ByVal groupIds As List(Of Guid), ByVal usr As User, ByVal mainGis As IGisMain)
		' A Nothing or empty list does nothing.
		If groupIds IsNot Nothing AndAlso groupIds.Any Then
			Dim debug = ApplicationInfo.GetInfo.Debug
			debug.Write("StartMacros ausführen", "ExecuteAutoStartMacro")

			Using db = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
				For Each groupId In groupIds
					Dim group = db.GetGroup(groupId)
					group.GroupMacro.LazyLoad()
					' GroupMacro is loaded first; the group's macros for this user are filtered to
					' auto-start ones and run in list order.
					Dim macros = GetGroupMacroList(group, usr.UserID).Where(Function(macro1) macro1.IsAutoStart)
					For Each macro In macros
						RunMacro(macro, mainGis)
					Next
				Next
			End Using
		End If
	End Sub
End Class
