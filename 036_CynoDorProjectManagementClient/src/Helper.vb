' Adds modal message box helpers to the shared Helper class. Each fills an empty title with the
' application name, then shows either a two-button box, returning the chosen button, or a box
' listing detail lines.
Imports CynoDor.Project.Management.Client.Windows.ViewModel
Imports CynoDor.Project.Management.Shared

Public Class Helper
  Inherits [Shared].Helper

  Public Shared Function ShowMessageTwoButtons(title As String, imgPath As String, message As String, button1Text As String, button2Text As String) As MessageBoxTwoButtonsVm.MessageBoxTwoButtonsResultEnum

    If String.IsNullOrEmpty(title) Then
      title = ApplicationInfo.GetInfo.AppName
    End If


    Dim messageBoxTwoButtons As New Windows.MessageBoxTwoButtons(title, imgPath, message, button1Text, button2Text)

    ' ShowDialog blocks until the window closes, so the result read next is the user's final
    ' choice.
    messageBoxTwoButtons.ShowDialog()
    Return messageBoxTwoButtons.MessageBoxTwoButtonsResult
  End Function

  Public Shared Sub ShowMessageDetails(title As String, description As String, details As List(Of String), footer As String)

    If String.IsNullOrEmpty(title) Then
      title = ApplicationInfo.GetInfo.AppName
    End If

    Dim messageBoxDetails As New Windows.MessageBoxDetails(title, details, description, footer)

    messageBoxDetails.ShowDialog()
  End Sub

End Class
