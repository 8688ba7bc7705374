' Turns exceptions into user messages. Entity update failures are logged and, where the innermost
' message names a known foreign key, replaced by a German explanation shown as a warning.
' Everything else goes to the shared message service.
Imports CynoDor.Shared.Error
Namespace Fehler
Public Class Message
  Public Shared Sub Show(ByVal ex As Exception)
    If TypeOf ex Is System.Data.Entity.Core.UpdateException Then
      Protocol.Write(ex)
      ShowUpdateException(ex)
    Else
      ApplicationInfo.GetInfo.Message.Show(ex)
    End If
  End Sub

  Public Shared Sub ShowUpdateException(ByVal ex As System.Data.Entity.Core.UpdateException)
    Dim errorMessage As String = GetExceptionMessage(ex)

    ' The first match wins; an unmatched message is shown unchanged, for example the raw database
    ' error text from the innermost exception.
    If errorMessage.ContainsIC("FK_UserUserGroup_UserGroup") Then
      errorMessage = "Sie können keine Benutzergruppe mit zugewiesenen Benutzern löschen."
    ElseIf errorMessage.ContainsIC("FK_ProjectGroup_Group") Then
      errorMessage = "Sie können keine Gruppe löschen, die in Arbeitsmappen verwendet wird."
    ElseIf errorMessage.ContainsIC("FK_Project_WorkbookSolution") Then
      errorMessage = "Sie können keinen Ordner löschen, der Arbeitsmappen enthält."
    ElseIf errorMessage.ContainsIC("FK_Table_Group") Then
      errorMessage = "Sie können keinen Gruppe löschen, die Daten enthält."
    ElseIf errorMessage.ContainsIC("FK_TableRelation_Table") Then
      errorMessage = "Die Gruppe enthält Tabellen, die mit anderen Tabellen verlinkt sind." & Environment.NewLine & "Bitte löschen Sie die Tabellen einzeln."
    ElseIf errorMessage.ContainsIC("FK_Group_GroupFolder") Then
      errorMessage = "Sie können keinen Ordner löschen, der Gruppen enthält."
    End If

    ApplicationInfo.GetInfo.Message.Show(New WarningException(errorMessage))
  End Sub

  Public Shared Function GetExceptionMessage(ByVal ex As Exception) As String
    ' Recurses down the InnerException chain, so an UpdateException wrapping a database exception
    ' yields only the database exception's text.
    If Not ex.InnerException Is Nothing Then
      Return GetExceptionMessage(ex.InnerException)
    End If
    Return ex.Message
  End Function
End Class
End Namespace
