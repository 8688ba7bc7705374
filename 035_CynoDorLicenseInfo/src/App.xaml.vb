' Keeps the application to one instance per executable: at startup it looks for other processes
' with the same name, and when one runs from the same file it brings that process's window to the
' front and shuts this one down.
Imports System.Diagnostics
Imports System.Windows

Public Class Application
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Boolean

    Private Sub Application_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup
        CloseRunningApplication()
    End Sub

    Private Sub CloseRunningApplication()
        Dim currentProcess As Process = Process.GetCurrentProcess()
        Dim runningProcesses() As Process = Process.GetProcessesByName(currentProcess.ProcessName)

        For Each CheckProcess In runningProcesses
            If CheckProcess.Id <> currentProcess.Id Then
                Dim sameFile As Boolean = False
                Try
                    ' Reading MainModule can fail for a process this one may not inspect; the
                    ' error is logged and that process counts as a different file.
                    sameFile = CheckProcess.MainModule.FileName = currentProcess.MainModule.FileName
                Catch ex As Exception
                    Fehler.Protocol.Write(ex)
                End Try
                If sameFile Then
                    SetForegroundWindow(CheckProcess.MainWindowHandle)
                    Me.Shutdown()
                End If
            End If
        Next
    End Sub
End Class
