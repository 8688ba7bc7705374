' Checks at startup whether the management database needs an update and, if so, runs it under a
' file-based exclusive lock while a waiting window shows progress.
' UpdateDatabaseWorker.CheckDataBase creates a DatabaseUpdater. That updater builds an
' UpdateDatabase from the configuration connection and the cached VersionInfo type, then runs an
' UpdateDatabaseWorker through WaitingWindowHandler. Any failed or refused update reaches the
' caller as an InfoException. UpdateMessageGetter separately asks the update service whether a
' newer version exists.
Imports System.ComponentModel
Imports System.Windows
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Shared
Imports CynoDor.UpdateBaseLib.Progressing.Model
Imports CynoDor.Contracts.Update.Model
Imports CynoDor.Project.ManagementData
Imports CynoDor.UpdateBaseLib
Imports CynoDor.UpdateBaseLib.UpdateService
Imports CynoDor.UpdateBaseLib.Progressing.UI
Imports CynoDor.Shared.Error
Imports CynoDor.Shared.Tools.InOut

Public Class DatabaseUpdater

    Private Shared _versionInfo As VersionInfo
    ''' <summary>
    ''' Each read sets UpdateBaseLib.Config.ApplicationPath before the version file name is
    ''' resolved. The VersionInfo itself is cached after the first read.
    ''' </summary>
    Public Shared ReadOnly Property VersionInfo As VersionInfo
        Get
            Dim ver = System.Reflection.Assembly.GetExecutingAssembly().GetFileVersion2

            UpdateBaseLib.Config.ApplicationPath = ApplicationInfo.GetInfo.AppPath

            If _versionInfo.IsNull Then
                If System.IO.File.Exists(UpdateBaseLib.Config.Client.GetVersionInfoFilename()) Then
                    _versionInfo = VersionInfo.DeserializeFromXml(UpdateBaseLib.Config.Client.GetVersionInfoFilename())
                    ' A version file left from another build keeps its data but loses its Type.
                    ' The update then runs with an empty type, as it does when no file exists.
                    If New Version(_versionInfo.Version).Equals(ver) = False Then
                        _versionInfo.Type = ""
                    End If
                Else
                    _versionInfo = New VersionInfo() With {.Version = ver.ToString, .Type = String.Empty}
                End If
            End If

            Return _versionInfo

        End Get
    End Property

    Private ReadOnly Property LockFileName As String
        Get
            Return System.IO.Path.Combine(ApplicationInfo.GetInfo.LogPath, "UpdateLock.cynodor")
        End Get
    End Property

    ''' <summary>
    ''' Returns True when no update is needed, or when the update ran and the worker left no Result.
    ''' Any text left in lockedMessage forces False.
    ''' </summary>
    Public Function CheckDataBase(ByRef lockedMessage As String) As Boolean

        CheckDataBase = True

        Dim exclusiveLock As New ExclusiveMode
        lockedMessage = String.Empty

        Try
            Dim updateDb As New ManagementData.UpdateDatabase(ApplicationInfo.GetInfo.CynoDorConfigConnectionInfo(False), VersionInfo.Type)

            If updateDb.IsUpToDate Then
                ' begin kein update notwendig
            Else
                ' If access is refused, the lock message is shown here and later also makes the
                ' result False.
                If ExclusiveMode.ExclusiveAccessPossible(LockFileName, lockedMessage) Then

                    'Exclusive Lock setzen
                    If exclusiveLock.Lock(LockFileName, $"CynoDor wird gerade aktualisiert. {Environment.NewLine}Bitte probieren Sie es gleich noch einmal.") Then
                        Dim updDb As New UpdateDatabaseWorker(updateDb)

                        Dim w As New WaitingWindowHandler(updDb, "CynoDor wird aktualisiert", False, False, True)
                        w.RunAsync()

                        If updDb.Result.IsNotNull() Then
                            CheckDataBase = False
                        End If

                    End If

                Else
                    Fehler.Message.Show(New InfoException(lockedMessage))
                End If

            End If

        Catch ex As Exception
            Fehler.Message.Show(ex)
            CheckDataBase = False
        Finally

            ' On every path, including failures, the lock is released and the lock file is
            ' deleted. Deletion errors are ignored.
            If exclusiveLock.IsNotNull Then
                exclusiveLock.Unlock()
            End If

            Try
                TryDeleteFile(LockFileName)
            Catch ex As Exception
            End Try
        End Try

        If Not lockedMessage.IsEmpty Then
            CheckDataBase = False
        End If

    End Function

End Class

Public Class UpdateDatabaseWorker : Inherits WaitingWorkerBase

    Private ReadOnly _updateDb As ManagementData.UpdateDatabase

    ''' <summary>
    ''' A failed check becomes an InfoException. It carries the lock message when there is one and a
    ''' generic message otherwise.
    ''' </summary>
    Public Overloads Shared Sub CheckDataBase()

        ApplicationInfo.GetInfo.Debug.Write("BEGIN", NameOf(CheckDataBase))

        Dim dbUpdater = New DatabaseUpdater

        Dim msg As String = String.Empty
        If Not dbUpdater.CheckDataBase(msg) Then

            If Not msg.IsEmpty Then
                Throw New InfoException(msg)
            End If

            Throw New InfoException("CynoDor wird nun beendet!")
        End If

        ApplicationInfo.GetInfo.Debug.Write("END", NameOf(CheckDataBase))

    End Sub

    Public Sub New(db As UpdateDatabase)
        _updateDb = db

        WorkerSupportsCancellation = False
    End Sub

    Protected Overrides Sub DoWorking()

        ' The user is asked to confirm only when the major version changes. Declining throws
        ' before Check runs.
        If _updateDb.CodeVersion.Major <> _updateDb.DatabaseVersion.Major Then
            If MessageBox.Show($"Wollen Sie CynoDor von Version {_updateDb.DatabaseVersion} auf Version {_updateDb.CodeVersion} aktualisieren.", "CynoDor aktualisieren", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                Throw New Exception("Aktualisierung wurde abgebrochen.")
            End If
        End If

        Dim versionText As String = _updateDb.CodeVersion.ToString

        While versionText.EndsWithIC(".0")
            versionText = versionText.Substring(0, versionText.Length - 2)
        End While

        Me.RaiseUpdateStatus($"Datenbank wird aktualisiert auf Version {versionText}")

        Try
            ' begin Datenbank Update
            _updateDb.Check()

            ' After the main check, the post-update actions run in the order of the dictionary's
            ' values, and each one posts its status text first.
            For Each post In _updateDb.PostUpdates.Values
                Me.RaiseUpdateStatus(post.StatusText)
                post.DoAction()

            Next

        Catch ex As Exception
            ' Any error sets the abort message for the waiting window and is rethrown with the
            ' original error as the inner exception.
            Me.RaiseSetAbortMessage($"Beim Update ist ein Fehler aufgetreten: {Environment.NewLine}Die Aktualisierung wurde abgebrochen. {Environment.NewLine}Bitte kontaktieren Sie Ihren Administrator.")
            Throw New Exception("Aktualisierung ist wegen eines Fehlers abgebrochen.", ex)
        End Try

    End Sub

End Class

''' <summary>
''' The update query runs either as a background DoWork handler or directly through RunWorkerSync.
''' </summary>
Public Class UpdateMessageGetter : Inherits BackgroundWorker

    Public Sub RunWorkerSync()
        Me.DoWorking(Nothing, New DoWorkEventArgs(Nothing))
    End Sub

    Protected Sub DoWorking(sender As Object, e As DoWorkEventArgs) Handles Me.DoWork
        Try
            Dim cynodorUpd = New Update.ViewModel.CynoDorUpdateWorker(ApplicationInfo.GetInfo.Config.UpdateStage)

            ' The database configuration is cast to the SQL Server serializer to pass the server
            ' and database names. Any other type throws, and the exception ends up in Result.
            cynodorUpd.Init(False, ApplicationInfo.GetInfo.AppName, ApplicationInfo.GetInfo.Customer.ID, DirectCast(ApplicationInfo.GetInfo.DbConfig(False), [Shared].Serializer.SqlServer).Server,
                          DirectCast(ApplicationInfo.GetInfo.DbConfig(False), [Shared].Serializer.SqlServer).Database)

            If String.IsNullOrEmpty(cynodorUpd.Info.Info.NewestVersion) = False Then

                Dim updateVersion = (New VersionNumber(cynodorUpd.Info.Info.NewestVersion))
                Dim installVersion = cynodorUpd.Info.InstalledVersion(cynodorUpd.Info.AppComponent.Name)

                ' Result is the notice text only when the newest version is not just a build
                ' update of the installed one. Otherwise it is empty, and on an exception it is
                ' the exception object.
                If Not updateVersion.IsBuildUpdate(installVersion) Then
                    e.Result = "Neues Update verfügbar"
                Else
                    e.Result = String.Empty
                End If
            Else
                e.Result = String.Empty
            End If

        Catch ex As Exception
            e.Result = ex
        End Try

    End Sub

End Class
