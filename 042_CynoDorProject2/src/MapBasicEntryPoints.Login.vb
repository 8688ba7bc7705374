Imports CynoDor.Project.ManagementData

Partial Public Class MapBasicEntryPoints

    ''' <summary>
    ''' Gibt MapBasic nach der Anmeldung die Rechte (1 = Lesen, 2 = Bearbeiten, wie die Ribbon-Editionen)
    ''' und den Anwendungstyp zurück und merkt sich die zu ladende Gruppenzusammenstellung.
    ''' </summary>
    Private Shared Sub SetLoginParams(groupCollectionId As String, ByRef accessRights As Short, ByRef applicationType As Short)
        accessRights = If(User IsNot Nothing AndAlso User.Admin, 2S, 1S)
        applicationType = CShort(Globals.AppInfo.ApplicationType)
        If Not String.IsNullOrEmpty(groupCollectionId) Then Globals.Info.UserSettings.LastGroupCollectionId = groupCollectionId
    End Sub

End Class
