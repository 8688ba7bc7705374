' Exports a MapInfo map window to a workspace file in the temporary folder, and collects the
' layers of a map window. ExportWorkspace needs a front map to do anything. It may rename the
' project window during the export and restores the name afterwards, even when the export threw.
' Given a positive window id, it writes that window's WindowInfo text itself; otherwise the
' application exports the whole workspace.
Imports System.IO
Imports System.Text
Imports CynoDor.Contracts.Gis
Imports CynoDor.Project.Contracts
Imports CynoDor.Shared.Tools
Namespace MapInfo
    Public Class MiWorkspaceExporter

        Public Shared Function ExportWorkspace(mapinfoApplication As Application, Optional windowId As Integer = 0, Optional renameMainWindow As Boolean = True) As String
            ' Nothing is exported and Nothing is returned unless the front map alias is positive,
            ' and Nothing is returned when the export fails.
            If CInt(mapinfoApplication.FrontMapAlias()) > 0 Then

                Dim renamedWindowName As String = Nothing
                Dim renamedWindowId As Integer
                ' With a temp path of C:\Temp this yields C:\Temp\tmpMapWindow.wor, and the next
                ' line gives C:\Temp\tmpMapWindow.wox; every call reuses these same names.
                Dim workspacePath As String = Path.Combine(Globals.Info.TempPath, $"tmpMapWindow{".wor" }")
                Dim woxPath As String = workspacePath.Replace(".wor", ".wox")
                Try
                    If renameMainWindow Then
                        'Temporarily rename the project window while the workspace is exported
                        renamedWindowId = CInt(mapinfoApplication.ProjektWindowId)
                        renamedWindowName = mapinfoApplication.Window(renamedWindowId).Name
                        mapinfoApplication.Window(renamedWindowId).Name = "workbook"
                    End If
                    ' Removes files left by an earlier call before this export writes new ones.
                    InOut.DeleteFile(workspacePath)
                    InOut.DeleteFile(woxPath)

                    If windowId > 0 Then

                        ' Only a positive window id takes this branch; the default of zero, and
                        ' any negative id, exports the whole workspace instead.
                        Dim wor As String = mapinfoApplication.MiEval($"WindowInfo({windowId},{15})", True)
                        ' The text is written in code page 1250 rather than the default UTF-8.
                        File.WriteAllText(workspacePath, wor, Encoding.GetEncoding(1250))
                    Else
                        mapinfoApplication.ExportWorkspace(workspacePath)
                    End If

                Catch ex As Exception
                    workspacePath = Nothing
                End Try
                ' The restore runs after the Try even when the export threw. It is skipped if no
                ' map is in front any more or if the saved name is empty.
                If renameMainWindow AndAlso CInt(mapinfoApplication.FrontMapAlias()) > 0 AndAlso Not String.IsNullOrEmpty(renamedWindowName) Then
                    mapinfoApplication.Window(renamedWindowId).Name = renamedWindowName
                End If
                Return workspacePath

            End If
            Return Nothing
        End Function

        Public Shared Function GetMapinfoLayers(mapinfoApplication As Application, windowId As Integer) As List(Of IGisApplication.IMapper.ILayer)
            Dim layers As New List(Of IGisApplication.IMapper.ILayer)
            ' The bound is Count - 1, so a map with no layers yields an empty list. The map is
            ' looked up again on each pass.
            For i As Integer = 0 To mapinfoApplication.Map(windowId).Layers.Count - 1
                layers.Add(mapinfoApplication.Map(windowId).Layer(i))
            Next
            Return layers
        End Function
    End Class
End Namespace
