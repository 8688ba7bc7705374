' Exceptions that wrap an inner error and put context in front of its message. The context is a
' control's type and ID, a bare control ID, or a KarteiBL dialog with its table, key column and,
' when it can be read, the current key value. A separate type wraps initialisation failures under
' a fixed message.
Imports CynoDor.Developer
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Gis

Namespace Global.CynoDor.Fehler

  Public Class DeveloperException : Inherits System.Exception

    Public Property ControlInfo As GcfControlInfo

    Public Sub New(ctlInfo As GcfControlInfo, innerException As Exception)
      MyBase.New($"(Control Type: {ctlInfo.Typ} Control_ID: {ctlInfo.Id}) --> {innerException.Message}", innerException)
      Me.ControlInfo = ctlInfo
    End Sub

    ''' <summary>
    ''' Only the message carries the ID here, and ControlInfo stays Nothing.
    ''' </summary>
    Public Sub New(ctlId As Long, innerException As Exception)
      MyBase.New($"(Control_ID: {ctlId}) --> {innerException.Message}", innerException)
    End Sub

    Public Sub New(bl As KarteiBL, innerException As Exception)
      MyBase.New(GetMessage(bl, innerException), innerException)
    End Sub

    ''' <summary>
    ''' Starts from the inner message and replaces it only when DlgInfo is set. Any failure inside
    ''' the outer Try keeps that plain message rather than losing the original error.
    ''' </summary>
    Private Shared Function GetMessage(bl As KarteiBL, innerException As Exception) As String
      Dim msg As String = innerException.Message
      Try
        If bl.DlgInfo IsNot Nothing Then
          Dim keyValue As String = String.Empty
          ' The key lookup is best effort. If MainGis is Nothing or the scalar query fails,
          ' keyValue stays empty and the text just omits it. A key of 42, for example, yields
          ' "KeyCol <column>=42".
          Try
            If bl.MainGis IsNot Nothing Then
              Dim selName = bl.GetSelectionNameMain()
              Dim sql = $"SELECT {selName}.{bl.DlgInfo.Schluesselspalte} FROM {selName}"
              Dim keyVal = CType(bl.MainGis.GisData.Table(selName).ExecuteScalar(sql, True), String)
              keyValue = "=" & keyVal
            End If
          Catch ex As Exception
          End Try

          msg = $"Fehler im Dialog ID={bl.DlgInfo.ID} (Tabelle {bl.DlgInfo.Tabelle} mit KeyCol {bl.DlgInfo.Schluesselspalte}{keyValue}) -> {innerException.Message}"
        End If
      Catch ex As Exception
      End Try
      Return msg
    End Function
  End Class

  Public Class DeveloperInitException : Inherits System.Exception

    Public Sub New(innerException As Exception)
      MyBase.New("Fehler beim Initialisieren der Karteikarte.", innerException)
    End Sub
  End Class


End Namespace
