' Holds update service settings and state: check interval, last check time, default action, newest
' version and stage. Init resets interval, last check and newest version, and leaves DefaultAction
' and UpdateStage unchanged.
Imports CynoDor.Contracts.Update

Namespace Model
Public Class UpdateServiceInfo

#Region "Properties"

  Public Property Interval() As Integer

  Public Property LastCheck() As Date?

  Public Property DefaultAction As UpdateAction = UpdateAction.DownloadOrInstall

  Public Property NewestVersion() As String = String.Empty

  Public Property UpdateStage As UpdateStage = UpdateStage.PROD
#End Region

#Region "Functions"

  Public Sub Init()
    Interval = 7
    LastCheck = New Date(1900, 1, 1, 0, 0, 0)
    NewestVersion = String.Empty
  End Sub

#End Region

End Class
End Namespace
