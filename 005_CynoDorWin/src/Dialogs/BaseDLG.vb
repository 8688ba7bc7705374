' Gives this base dialog, and every dialog inheriting it, a Shift+F2 shortcut that shows a message
' box with the entry assembly's name, file date, file version and directory.
Imports CynoDor.Resources
Imports System.Text

Namespace Dialogs

    Public Class BaseDLG

        Private Sub BaseDLG_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            Try
                If e.Shift AndAlso e.KeyCode = Keys.F2 Then
                    Dim result As New StringBuilder
                    Dim entryAssembly = CynoDor.[Shared].Tools.AssemblyInfo.GetEntryAssembly
                    result.AppendLine(String.Format("AssemblyName:  {0}", entryAssembly.GetName2))
                    ' If reading the file date fails, the error is swallowed and only the
                    ' AssemblyDate line is left out, while the other lines are still shown.
                    Try
                        Dim location = entryAssembly.Location
                        If IO.File.Exists(location) Then
                            Dim fileinfo As New IO.FileInfo(location)
                            result.AppendLine(String.Format("AssemblyDate:  {0}", fileinfo.LastWriteTime))
                        End If
                    Catch ex As Exception
                    End Try
                    result.AppendLine(String.Format("Version:       {0}", entryAssembly.GetFileVersion))
                    result.AppendLine(String.Format("DirectoryPath: {0}", entryAssembly.GetDirectoryName))
                    MessageBox.ShowInfo(result.ToString)
                End If
            Catch ex As Exception
                ' Any other failure while building the text is shown in a plain message box
                ' instead of being raised.
                MsgBox(ex.Message)
            End Try
        End Sub
    End Class

End Namespace
