' Restores a city workspace from a user-chosen .wor file by keeping only its map and window
' commands and replaying them. RunWorFenster first reads the file and collects the tables it
' opens. It then checks that each of those tables belongs to one of the project groups and throws
' a warning listing any missing ones. Only then does it run the kept commands through
' WorkspaceLoader and rename the windows so that the one named after the file becomes
' "Hauptfenster".
Imports System.IO
Imports System.Text
Imports System.Data.Entity.Core
Imports CynoDor.Contracts
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.Shared
Imports CynoDor.Shared.Error

Namespace Workspace

	''' <summary>Laden eines Cities Arbeitsbereiches</summary>
	Public Class CityWorParser

		Private Property Groups As List(Of Group)

		Public Sub New(groups As List(Of Group))

			Me.Groups = groups
		End Sub

		''' <summary>
		''' Starts in the Daten folder under the application path when it exists; nothing happens if
		''' the dialog is cancelled.
		''' </summary>
		Public Sub RunWorFenster()

			Dim ofd As New Microsoft.Win32.OpenFileDialog With {
				.Filter = "CynoDor City Arbeitsbereich (*.wor)|*.wor"
			}

			Dim dir = IO.Path.Combine(Globals.Info.AppPath, "Daten")
			If (IO.Directory.Exists(dir)) Then
				ofd.InitialDirectory = dir
			Else
				ofd.InitialDirectory = Globals.Info.AppPath
			End If

			If (ofd.ShowDialog) Then
				RunWorFenster(ofd.FileName)
			End If
		End Sub

		Private Sub RunWorFenster(fileName As String)

			Dim openTables As New List(Of String)
			Dim worCmds As New Text.StringBuilder

			Using sr = New StreamReader(fileName, System.Text.Encoding.GetEncoding(1252))
				Dim cmd As String = sr.ReadLine

				Dim isOpenWindowCmd As Boolean = False
				Dim addSpecialAreaLine As Boolean = False

				Do While Not cmd Is Nothing

					' Lines starting with "!" are skipped and end any running window block.
					Do While Not cmd Is Nothing AndAlso cmd.StartsWithIC("!")
						cmd = sr.ReadLine()
						isOpenWindowCmd = False
					Loop


					' Collects the alias after the quoted path, e.g. Open Table
					' "C:\d\Strassen.TAB" As Strassen Interactive gives parts(2) "As Strassen
					' Interactive", then "Strassen Interactive", then "Strassen"; a word must
					' follow the alias.
					Do While Not cmd Is Nothing AndAlso cmd.StartsWithIC("OPEN TABLE")
						Dim parts() As String = cmd.Split(Chr(34))
						Dim tableName As String = parts(2).Trim

						Dim index As Integer = tableName.IndexOf(" ")
						tableName = tableName.Substring(index).Trim
						index = tableName.IndexOf(" ")
						tableName = tableName.Substring(0, index).Trim
						openTables.Add(tableName)
						cmd = sr.ReadLine()
						isOpenWindowCmd = False
					Loop

					' Inside a window block, indented lines are kept. A "Create" line starts an
					' object whose "(", Region, Pline and Multipoint lines are kept too. Any other
					' line ends the block and is tested below as a possible new command.
					If isOpenWindowCmd Then
						If cmd.StartsWithIC(" ") Then
							worCmds.AppendLine(cmd)
						ElseIf cmd.StartsWithIC("Create") Then
							addSpecialAreaLine = True
							worCmds.AppendLine(cmd)
						ElseIf addSpecialAreaLine AndAlso (cmd.StartsWithIC("(") OrElse cmd.StartsWithIC("Region") OrElse cmd.StartsWithIC("Pline") OrElse cmd.StartsWithIC("Multipoint")) Then
							worCmds.AppendLine(cmd)
						Else
							addSpecialAreaLine = False
							isOpenWindowCmd = False
						End If
					End If

					If cmd.StartsWithIC("MAP FROM ") OrElse cmd.StartsWithIC("SET WINDOW ") OrElse cmd.StartsWithIC("SET MAP ") OrElse cmd.IsEqual("SET MAP", True) Then
						worCmds.AppendLine(cmd)
						isOpenWindowCmd = True
					End If

					cmd = sr.ReadLine()
				Loop
			End Using

			Dim openProjektTables As New List(Of String)
			Dim info = Globals.Info
			Using dataBl As ProjektManagementDataStoreBL = info.ProjektManagementDataStoreBL

				' Each group is reloaded from the data store by its ID so its tables' display
				' names can be compared.
				For Each projektGroup As Group In (From g In Groups Select dataBl.GetGroup(g.GroupID))
					projektGroup.Table.LazyLoad()
					openProjektTables.AddRange((From t In projektGroup.Table Select t.DisplayName).ToList)
				Next

			End Using

			Dim sbTablesAreNotOpen As New StringBuilder
			' Names are compared case-insensitively; all missing tables are listed, sorted, before
			' the warning stops the restore.
			For Each tableName As String In (From t In openTables Order By t Select t)
				If openProjektTables.Where(Function(t) t.IsEqual(tableName, True)).Count() = 0 Then
					sbTablesAreNotOpen.AppendLine($" - {tableName}")
				End If
			Next

			If sbTablesAreNotOpen.Length > 0 Then
				Throw New WarningException($"Die folgenden Tabellen sind nicht geöffnet:{System.Environment.NewLine}{System.Environment.NewLine}{sbTablesAreNotOpen.ToString}{System.Environment.NewLine}{System.Environment.NewLine}Das Wiederherstellen kann nicht durchgeführt werden.")
			End If

			Dim workLoader = New WorkspaceLoader(info.MainGis)

			If (workLoader.RunWorkspace(worCmds.ToString)) Then


				' The first pass clears any "Hauptfenster" name from document windows and gives
				' every window a close button. The second pass names the document window matching
				' the file, e.g. "Innenstadt" for Innenstadt.wor, as "Hauptfenster" without a
				' close button.
				Dim n = info.MainGis.GisApplication.Windows.Count
				If n > 0 Then
					Dim activeWindowName As String = IO.Path.GetFileNameWithoutExtension(fileName)
					info.MainGis.GisApplication.Window(-1)

					For index As Integer = 0 To n - 1
						If info.MainGis.GisApplication.Window(index).Typ = IGisApplication.IWindow.WindowTyp.Document Then
							If info.MainGis.GisApplication.Window(index).Name.IsEqual("Hauptfenster", True) Then
								info.MainGis.GisApplication.Window(index).Name = Nothing
							End If

						End If

						info.MainGis.GisApplication.Window(index).ShowCloseButton = True
					Next


					For index As Integer = 0 To n - 1
						If info.MainGis.GisApplication.Window(index).Typ = IGisApplication.IWindow.WindowTyp.Document Then
							If info.MainGis.GisApplication.Window(index).Name.IsEqual(activeWindowName, True) Then
								info.MainGis.GisApplication.Window(index).Name = "Hauptfenster"
								info.MainGis.GisApplication.Window(index).ShowCloseButton = False
							End If
						End If

					Next
				End If
			End If
		End Sub
	End Class
End Namespace

Namespace Fehler

	''' <summary>
	''' Forwards to the client's Fehler.Message so code in this namespace can call Fehler.Message
	''' directly.
	''' </summary>
	Public Class Message

		Public Shared Sub Show(ex As Exception)
			Project.Management.Client.Fehler.Message.Show(ex)
		End Sub

		Public Shared Sub ShowUpdateException(ex As UpdateException)
			Project.Management.Client.Fehler.Message.ShowUpdateException(ex)
		End Sub
	End Class

	''' <summary>
	''' Class for Protocol Erroor
	''' </summary>
	''' <remarks></remarks>
	Public Class Protocol

		Public Shared Sub Write(ex As Exception)
			Project.Management.Client.Fehler.Protocol.Write(ex)
		End Sub
	End Class
End Namespace
