Imports CynoDor.Project.Management.Shared
Imports System.Windows.Threading
Imports CynoDor.Project.ManagementData
Imports System.Windows
Imports System.IO
Imports CynoDor.Contracts.Update
Imports CynoDor.UpdateBaseLib
Imports CynoDor.UpdateBaseLib.Progressing
Imports CynoDor.UpdateBaseLib.Progressing.UI
Imports CynoDor.UpdateBaseLib.Progressing.ViewModel
Imports CynoDor.Shared
Imports CynoDor.Shared.[Error]

Partial Class Application

    ''' <summary>
    ''' Restarts the management application for the same user after installation.
    ''' </summary>
    Private Sub StartCynoDorManagement()
        Dim cynoDorManagement As New Process()
        cynoDorManagement.StartInfo.FileName = IO.Path.Combine(CynoDor.UpdateBaseLib.Config.ApplicationPath, "CynoDor.Management.exe")
        ' Quotes in the name are escaped with a backslash, so the name stays one argument; for
        ' example a"b becomes -u "a\"b". A missing name becomes an empty string.
        Dim userName As String = If(Globals.AppInfo.UserName, String.Empty).Replace("""", "\""")
        cynoDorManagement.StartInfo.Arguments = $"-u ""{userName}"""
        cynoDorManagement.Start()
    End Sub

    Private Sub Application_DispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        Globals.AppInfo.Message.Show(e.Exception)
        ' Marking the exception handled keeps WPF from terminating the process abruptly; the app
        ' then shuts down in an orderly way.
        e.Handled = True
        Me.Shutdown()
    End Sub

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs)

        Dim startAuthenticated As Boolean = False

        ' The app has no main window of its own, so it stays alive until Shutdown is called
        ' explicitly; every path below ends in a Shutdown.
        Application.Current.ShutdownMode = ShutdownMode.OnExplicitShutdown


        For i As Integer = 0 To e.Args.Length - 1

            Select Case e.Args(i).ToLower ' -zu User 
                Case "-u", "-user"

                    ' "-u" or "-user" (any case) counts only when a name follows it. The user must
                    ' exist, be an admin and be allowed to update; otherwise nothing is installed.
                    If e.Args.Length > (i + 1) Then

                        Dim loginUser As User = Globals.AppInfo.ProjektManagementDataStoreBL.GetUser(e.Args(i + 1))

                        If loginUser.IsNotNull AndAlso loginUser.Admin AndAlso Globals.AppInfo.ProjektManagementDataStoreBL.CanUpdate(loginUser.Name) Then ' Falls ein admin Aktualisierung aufruft ---> Nur wenn Sperre vorhanden ist
                            Globals.AppInfo.User = loginUser
                            startAuthenticated = True
                        End If

                    End If

            End Select

        Next

        ' Login vorhanden, also Aktualisierung starten
        If startAuthenticated Then

            Try

                Dim installer As New UpdateInstaller

                Dim prgHandler As New WaitingWindowHandler(installer, "CynoDor wird installiert", False, False, False)

                AddHandler prgHandler.Finished, AddressOf Me.Installer_Finished
                ' The installer runs in the background; Installer_Finished takes over when it
                ' completes.
                prgHandler.RunAsync()

            Catch ex As Exception

                Globals.AppInfo.Message.Show(New Exception("Fehler beim Aufruf des Installers.", ex))

                Me.Shutdown()

            End Try

        Else

            Me.Shutdown()

        End If

    End Sub


    Private Sub Progress_WindowClosed()
        Me.Shutdown()
    End Sub

    Private Sub Installer_Finished(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)

        Dim protokollUpdate As New CynoDorUpdateInfo()

        Dim installStage As UpdateStage

        ' The stage is taken from the first letter of the configured stage: "alpha" gives Alpha,
        ' "beta" gives Beta, and an empty or other value gives Release.
        If ApplicationInfo.GetInfo.Config.UpdateStage.IsEmpty Then
            installStage = UpdateStage.Release
        Else
            Dim stage As String = ApplicationInfo.GetInfo.Config.UpdateStage.Substring(0, 1).ToUpper()

            Select Case stage
                Case "A"
                    installStage = UpdateStage.Alpha

                Case "B"
                    installStage = UpdateStage.Beta
                Case Else
                    installStage = UpdateStage.Release
            End Select
        End If

        ' The installation is recorded as completed whatever the installer's result was.
        protokollUpdate.Init(False, Globals.AppInfo.AppName, Globals.AppInfo.Customer.ID, Globals.AppInfo.DbConfig.Server, Globals.AppInfo.DbConfig.Database, installStage)
        protokollUpdate.CompleteInstallation()

        Globals.AppInfo.Debug.Write("Installation durchgeführt")


        ProgressHandler.CloseTitledWaitingWindow()

        ' Management restarts only after a Nothing result or an InfoException; any other result
        ' leaves it closed.
        If IsNothing(e.Result) Then

            StartCynoDorManagement()

        ElseIf TypeOf e.Result Is InfoException Then
            StartCynoDorManagement()
        End If

        Me.Shutdown()

    End Sub


End Class
