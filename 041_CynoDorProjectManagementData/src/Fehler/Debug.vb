' Writes debug messages as rows of the Debug entity through the project-management data store.
' Each row carries a category label, the instance ID, machine, user and local time. Each Write
' opens its own context and saves immediately.
Namespace Fehler
Public Class Debug
  Private Property ConnectionInfo As EntityConnectionInfo
  Public Sub New(connInfo As EntityConnectionInfo)
    ConnectionInfo = connInfo
  End Sub

  Public Property InstanceID As String
  Public Sub Write(msg As String)
    Write(msg, CategoryEnum.None)
  End Sub

  Public Sub Write(msg As String, category As CategoryEnum)
    WriteLogEntry(msg, category)
  End Sub

  Private Sub WriteLogEntry(msg As String, category As CategoryEnum)
    Try
      Using db As New CynoDor_ProjektManagementDataStore(ConnectionInfo.EntityConnectionString)
        Dim dbg = ManagementData.Debug.CreateDebug(Guid.NewGuid, msg)
        ' The three named categories get spaced labels; None is stored as its enum name "None".
        Select Case category
          Case CategoryEnum.Management
            dbg.Category = "Management"
          Case CategoryEnum.CynoDor_Project
            dbg.Category = "CynoDor Project"
          Case CategoryEnum.CynoDor_City
            dbg.Category = "CynoDor City"
          Case Else
            dbg.Category = category.ToString
        End Select

        dbg.InstanceID = InstanceID
        dbg.HostName = Environment.MachineName
        dbg.UserName = Environment.UserName
        dbg.Date = Now
        db.AddToDebug(dbg)
        db.SaveChanges()
      End Using
    Catch ex As Exception
      ' Any failure, including a failed save, is handed to Protocol instead of reaching the
      ' caller.
      Fehler.Protocol.Write(ex)
    End Try
  End Sub

  Public Enum CategoryEnum
    Management
    CynoDor_Project
    CynoDor_City
    None
  End Enum

End Class
End Namespace
