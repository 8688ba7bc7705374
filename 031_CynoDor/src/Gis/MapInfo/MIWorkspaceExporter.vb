' Exports a map window's workspace into a fixed temporary .wor file and collects the layers of a
' map window. Both work on an Application object.
Imports System.IO
Imports MapInfo.Types
Imports CynoDor.Shared.Tools

Namespace Gis.MapInfo
Public Class MIWorkspaceExporter

  ''' <summary>
  ''' Returns Nothing when no map is in front or when writing the file failed. Otherwise the path
  ''' is returned.
  ''' </summary>
  Public Shared Function ExportWorkspace(mapinfoApplication As Application, windowId As Integer) As String
    Dim mapName As String = Nothing
    ' A front map alias of zero or less is treated as "no map", and nothing is written.
    If CInt(mapinfoApplication.FrontMapAlias()) <= 0 Then
      Return Nothing
    End If
    Dim workspacePath As String = IO.Path.Combine(Globals.TempPath, "tmpMapWindow.wor")
    Dim winId As Integer
    Try
      winId = CInt(mapinfoApplication.ProjektWindowId)
      mapName = mapinfoApplication.Window(winId).Name
      ' The window is renamed to "workbook" for the export. The Finally block restores the
      ' original name only if a name was read and a map is still in front.
      mapinfoApplication.Window(winId).Name = "workbook"

      InOut.DeleteFile(workspacePath)

      ' A positive windowId writes the WindowInfo(…,15) text in code page 1250. Otherwise the
      ' whole workspace is exported.
      If windowId > 0 Then
        Dim s As String = mapinfoApplication.MiEval($"WindowInfo({windowId},15)", True)
        File.WriteAllText(workspacePath, s, System.Text.Encoding.GetEncoding(1250))
      Else
        mapinfoApplication.ExportWorkspace(workspacePath)
      End If
    Catch ex As Exception
      ' Any failure is turned into a Nothing result instead of being passed to the caller.
      workspacePath = Nothing
    Finally
      If CInt(mapinfoApplication.FrontMapAlias()) > 0 AndAlso Not String.IsNullOrEmpty(mapName) Then
        mapinfoApplication.Window(winId).Name = mapName
      End If
    End Try

    Return workspacePath
  End Function

  Public Shared Function GetMapinfoLayers(mapinfoApplication As Application, windowId As Integer) As List(Of CynoDor.Contracts.Gis.IGisApplication.IMapper.ILayer)
    Dim lst As New List(Of CynoDor.Contracts.Gis.IGisApplication.IMapper.ILayer)
    ' Layers are read by zero-based index from 0 to Count - 1, in the map's own order.
    For i = 0 To mapinfoApplication.Map(windowId).Layers.Count - 1
      lst.Add(mapinfoApplication.Map(windowId).Layer(i))
    Next
    Return lst
  End Function

End Class
End Namespace
