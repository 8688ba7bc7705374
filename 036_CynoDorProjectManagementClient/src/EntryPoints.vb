''' <summary>
''' Static entry points that open the management windows as modal dialogs, each logging any
''' exception through Fehler.Protocol instead of rethrowing it. The debug variant first loads the
''' named user through the shared data-store object, which is disposed after the lookup, into the
''' shared application info before MainWindow opens. ShowManagementInfoDebug splits its argument on
''' '&amp;', so "g1&amp;g2" yields two Guids, and a malformed Guid is only logged. The parameterless
''' settings overload disallows database creation.
''' </summary>
Public Class EntryPoints
  Public Shared Sub ShowManagementDebug(ByVal userName As String)
    Try
      Using bl As [Shared].ProjektManagementDataStoreBL = Client.ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
        Client.ApplicationInfo.GetInfo.User = bl.GetUser(userName)
      End Using

      Dim window As New MainWindow()
      window.ShowDialog()
    Catch ex As Exception
      Client.Fehler.Protocol.Write(ex)
    End Try
  End Sub

  Public Shared Sub ShowManagementInfoDebug(groupIDs As String)
    Try
      Dim groupList = groupIDs.Split("&"c).Select(Function(g) New Guid(g)).ToList
      Dim window = New GroupInfoWindow(groupList)
      window.ShowInTaskbar = True
      window.ShowDialog()
    Catch ex As Exception
      Client.Fehler.Protocol.Write(ex)
    End Try
  End Sub

  Public Shared Sub ShowManagement()
    Try
      Dim window As New MainWindow()
      window.ShowDialog()
    Catch ex As Exception
      Client.Fehler.Protocol.Write(ex)
    End Try
  End Sub
  Public Shared Sub ShowManagementSettings()
    ShowManagementSettings(False)
  End Sub

  Public Shared Sub ShowManagementSettings(ByVal allowDbCreation As Boolean)
    Try
      Dim view As New Client.DatabaseManagement.DatabaseManagementWindow
      view.AllowDbCreation = allowDbCreation
      view.ShowWarningOnExit = True
      view.ShowDialog()
    Catch ex As Exception
      Client.Fehler.Protocol.Write(ex)
    End Try
  End Sub
End Class
