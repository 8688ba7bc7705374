Imports CynoDor.Project.ManagementData

''' <summary>
''' Zugriffsprotokoll (ApplicationInfo.AccessLog): schreibt Einträge in die Tabelle AccessLogging,
''' solange die zuletzt mit EnableLogging gesetzte Gruppe die Zugriffsprotokollierung
''' (GroupMetaDataKey.AccessLogging, Vorgabe True) eingeschaltet hat.
''' </summary>
Public Class AccessLogging
    Private ReadOnly _entityConnectionString As String

    Public Sub New(entityConnectionString As String)
        _entityConnectionString = entityConnectionString
    End Sub

    Public Property Enabled As Boolean

    Public Sub EnableLogging(group As Group)
        Enabled = group IsNot Nothing AndAlso group.GetGroupMetaDataValue(GroupMetaDataKey.AccessLogging).ConvertTo(Of Boolean)(True)
    End Sub

    Public Sub WriteLog(category As String, [class] As String, item As String)
        If Not Enabled Then Return
        Using store As New CynoDor_ProjektManagementDataStore(_entityConnectionString)
            Dim entry = Global.CynoDor.Project.ManagementData.AccessLogging.CreateAccessLogging(Guid.NewGuid(), category, [class], ApplicationInfo.GetInfo.UserName)
            entry.Item = item
            entry.Date = Date.Now
            store.AddToAccessLogging(entry)
            store.SaveChanges()
        End Using
    End Sub
End Class
