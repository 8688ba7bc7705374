Imports System.Threading
Imports System.Windows.Threading
Imports CynoDor.Shared.Error
Imports CynoDor.Project.Management.Shared
Imports System.Windows
Imports System.Windows.Media
Imports System.Diagnostics

Public Class Application
    Inherits System.Windows.Application

    ''' <summary>
    ''' Win32 call used to bring the main window of another instance of this program to the front.
    ''' </summary>
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As System.IntPtr) As Boolean

    ''' <summary>
    ''' Set when a -groups startup argument is seen; startup then opens the group info window for
    ''' GroupIDs instead of the normal main window.
    ''' </summary>
    Private Property IsManagementInfo As Boolean = False
    Private Property GroupIDs As String = ""

    ''' <summary>
    ''' Last-chance handler for exceptions on the UI thread: it shows the error and marks it
    ''' handled, so the application keeps running instead of terminating.
    ''' </summary>
    Private Sub Application_DispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        Fehler.Message.Show(e.Exception)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Startup order: start the duplicate-instance check in the background, parse arguments, check
    ''' the database, then show one modal window; when that dialog returns, or any step throws, the
    ''' application shuts down.
    ''' </summary>
    Private Sub ApplicationStartup(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs)
        Try
            ' An invisible 1×1 borderless window, kept off the taskbar, stays open while the
            ' startup checks run and is closed before the modal window opens.
            Dim _splashScreenWindow As New Window With {
                    .AllowsTransparency = True,
                    .Background = Brushes.Transparent,
                    .WindowStyle = WindowStyle.None,
                    .Top = 0, .Left = 0,
                    .Width = 1, .Height = 1,
                    .ShowInTaskbar = False
                }
            _splashScreenWindow.Show()

            ' Returns at once; the search for another instance runs about two seconds later, while
            ' the rest of startup goes on.
            CloseRunningApplicationAsync()

            Dim info = CynoDor.Project.Management.Shared.ApplicationInfo.GetInfo()
            Dim userName As String

            ApplicationInfo.StartupArgs = e.Args

            ''Check for Administrator User
            ''Startup Parameters -USER:Username
            Try
                If e.Args.Count > 0 Then
                    For i = 0 To e.Args.Count - 1
                        ' Flags match without regard to case and take the next argument as their
                        ' value; the loop does not skip that value, so it is also matched against
                        ' the flags on the next pass.
                        Select Case e.Args(i).ToLower
                            Case "-u", "-user"
                                userName = e.Args(i + 1)
                                ' The user is set only if found and marked as admin; otherwise
                                ' info.User is left as it was.
                                Dim User = info.ProjektManagementDataStoreBL.GetUser(userName)
                                If User.IsNotNull AndAlso User.Admin Then
                                    info.User = User
                                End If
                            Case "-groups"
                                ' Example: "-groups a&b" stores "a&b", which StartManagementInfo
                                ' later splits into two Guids.
                                GroupIDs = e.Args(i + 1)
                                IsManagementInfo = True
                        End Select
                    Next
                End If
            Catch ex As Exception
                ' A flag given as the last argument makes the indexing throw; the error is only
                ' logged, the remaining arguments are not parsed and startup continues.
                Fehler.Protocol.Write(ex)
            End Try

            ' Datenbank
            Dim dbUpdater = New DatabaseUpdater()
            Dim ErrorMessage As String = String.Empty
            ' A failed check with an empty message lets startup continue; a non-empty message is
            ' thrown and shown by the outer catch, which ends startup.
            If Not dbUpdater.CheckDataBase(ErrorMessage) Then
                If Not ErrorMessage.IsEmpty Then
                    Throw New InfoException(ErrorMessage)
                End If
            End If

            _splashScreenWindow.Close()

            If IsManagementInfo Then
                StartManagementInfo(GroupIDs)
            Else
                StartManagement()
            End If

        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
        ' Reached after the modal window closes, or after an error, so the process never stays
        ' alive without a window.
        Me.Shutdown()
    End Sub

    Private Sub CloseRunningApplicationAsync()
        Dim thr As New Thread((Sub()
                                   Thread.Sleep(2000)
                                   Me.CloseRunningApplication()
                               End Sub))
        thr.Start()
    End Sub

    ''' <summary>
    ''' Closes other running PM process.
    ''' </summary>
    Private Sub CloseRunningApplication()
        ' Another process counts as this program only if it has the same process name and the same
        ' executable path.
        Dim myProcess As Process = Process.GetCurrentProcess()
        Dim allProzesses As Process() = Process.GetProcessesByName(myProcess.ProcessName)
        For Each aProcess As Process In allProzesses
            If aProcess.Id <> myProcess.Id Then
                Dim sameFile As Boolean = False
                Try
                    ' Reading MainModule can throw for processes this one may not inspect;
                    ' sameFile then stays False and that process is left alone.
                    sameFile = aProcess.MainModule.FileName = myProcess.MainModule.FileName
                Catch ex As Exception
                    Fehler.Protocol.Write(ex)
                End Try
                If sameFile Then
                    Try
                        Application.SetForegroundWindow(aProcess.MainWindowHandle)
                    Catch ex As Exception
                        Fehler.Message.Show(ex)
                    End Try
                    Try
                        ' This runs on the worker thread, so shutdown is queued on the UI
                        ' dispatcher; this newer instance exits and the existing one stays in
                        ' front.
                        Me.Dispatcher.BeginInvokeShutdown(DispatcherPriority.Normal)
                    Catch ex As Exception
                        Fehler.Message.Show(ex)
                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' normal project management start
    ''' </summary>
    Private Sub StartManagement()
        Try
            Dim main = New MainWindow() With {.ShowInTaskbar = True}
            main.ShowDialog()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    Private Sub StartManagementInfo(pGroupIDs As String)
        Try
            ' Each '&'-separated part must be a valid Guid; a bad part throws and is shown, and no
            ' window opens.
            Dim ids = pGroupIDs.Split("&"c).Select(Function(g As String) New Guid(g)).ToList()
            Dim groupWindow = New GroupInfoWindow(ids) With {.ShowInTaskbar = True}
            groupWindow.ShowDialog()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

End Class
