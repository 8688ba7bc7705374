Imports System.IO

Partial Public Class UpdateInstaller

    ''' <summary>
    ''' Beendet die laufenden CynoDor-Programme aus dem Anwendungsverzeichnis, die ersetzt werden
    ''' (CynoDor.Management.exe, CynoDor.LicenseInfo.exe), damit sie anschließend gesperrt werden können.
    ''' Project.mbx läuft in MapInfo Pro und wird nicht beendet.
    ''' </summary>
    Private Sub CloseCynoDor()

        Dim currentId As Integer = Process.GetCurrentProcess().Id

        For Each exeFile As String In GetApplicationFileNames().Where(Function(f) f.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))

            For Each runningProcess As Process In Process.GetProcessesByName(Path.GetFileNameWithoutExtension(exeFile))

                Try

                    If runningProcess.Id <> currentId AndAlso String.Equals(runningProcess.MainModule.FileName, exeFile, StringComparison.OrdinalIgnoreCase) Then

                        Globals.AppInfo.Debug.Write($"{exeFile.Highlight} wird beendet")

                        If Not runningProcess.CloseMainWindow() OrElse Not runningProcess.WaitForExit(5000) Then
                            runningProcess.Kill()
                            runningProcess.WaitForExit(5000)
                        End If

                    End If

                Catch ex As Exception

                    Globals.AppInfo.Protocol.Write(ex)

                End Try

            Next

        Next

    End Sub

End Class
