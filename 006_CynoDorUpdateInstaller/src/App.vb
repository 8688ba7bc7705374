Imports CynoDor.Shared
Imports CynoDor.Shared.[Error]
Imports CynoDor.Shared.Tools
Imports CynoDor.Project.Management.Shared
Imports CynoDor.UpdateBaseLib.UpdateService
Imports System.IO
Imports CynoDor.Contracts.Update.Model
Imports CynoDor.UpdateBaseLib
Imports CynoDor.UpdateBaseLib.Tools
Imports CynoDor.UpdateBaseLib.Progressing.Model
Imports CynoDor.UpdateBaseLib.Progressing.UI
Imports CynoDor.Project.ManagementData

''' <summary>
''' Globale Daten wie App-Infos
''' </summary>
Public Class Globals

    Public Shared ReadOnly Property AppInfo() As ApplicationInfo
        Get
            Return ApplicationInfo.GetInfo
        End Get
    End Property

End Class

Partial Public Class UpdateInstaller
    Inherits WaitingWorkerBase

    ''' <summary>
    ''' Runs the update in a fixed order: lock the application files, extract the downloaded zips,
    ''' apply their deletion and hint instructions, then write Version.xml. Locking must come first
    ''' so that the extracted files can replace the executables. The zip paths from extraction are
    ''' passed on so that their metainfo is read from the same set of files. The Finally block
    ''' unlocks in every case, including early failures.
    ''' </summary>
    Protected Overrides Sub DoWorking()

        ' Passed ByRef to DoMetainfoInstructions, which sets it when a listed file could not be
        ' deleted; nothing here reads it afterwards.
        Dim warnings As Boolean = False


        Try

            CloseCynoDor()
            RaiseUpdateStatus("Anwendung wird gesperrt")
            CheckCallingApplicationAndLock()
            RaiseUpdateStatus("Dateien werden entpackt")
            Dim zipFiles As IEnumerable(Of String) = InstallZipFiles()

            RaiseUpdateStatus("Anwendung wird aktualisiert")
            DoMetainfoInstructions(zipFiles, warnings)

            CreateOrReplaceVersionXml()

        Catch exWarning As WarningException

            ' Warnings, including the "already up to date" abort from InstallZipFiles, pass
            ' through unchanged so that they are not wrapped as errors by the general handler
            ' below.
            Throw

        Catch exDirectoryNotFound As DirectoryNotFoundException

            ' This catch must come before the IOException catch, because
            ' DirectoryNotFoundException derives from IOException and VB uses the first matching
            ' Catch.
            Globals.AppInfo.Protocol.Write(exDirectoryNotFound)
            Throw New WarningException(exDirectoryNotFound.Message)

        Catch exAccess As UnauthorizedAccessException

            ' CheckCallingApplicationAndLock throws this type after its retries run out, so a
            ' locked executable ends here as an "in use" warning rather than an error.
            Globals.AppInfo.Protocol.Write(exAccess)

            Dim notUpdatableMessage As String = $"CynoDor wird gerade verwendet{Environment.NewLine}und kann daher nicht aktualisiert werden.{Environment.NewLine}(Verzeichnis {Globals.AppInfo.AppPath}){Environment.NewLine}Bitte versuchen Sie es später noch einmal."
            RaiseSetAbortMessage(notUpdatableMessage)

            Throw New WarningException(notUpdatableMessage)

        Catch exIO As IOException

            Globals.AppInfo.Protocol.Write(exIO)

            Dim notUpdatableMessage As String = $"CynoDor wird gerade verwendet{Environment.NewLine}und kann daher nicht aktualisiert werden.{Environment.NewLine}(Verzeichnis {Globals.AppInfo.AppPath.Highlight}){Environment.NewLine}Bitte versuchen Sie es später noch einmal."
            RaiseSetAbortMessage(notUpdatableMessage)

            Throw New WarningException(notUpdatableMessage)

        Catch ex As Exception

            ' Any other failure, such as a failed move in Extract, is logged, shown as an abort
            ' message and rethrown with the original as inner exception.
            Globals.AppInfo.Protocol.Write(ex)

            RaiseSetAbortMessage($"Es ist ein Fehler aufgetreten:{Environment.NewLine}Die Aktualisierung wurde abgebrochen.")

            Throw New Exception("Die Aktualisierung ist wegen eines Fehlers abgebrochen.", ex)

        Finally

            RaiseUpdateStatus("Anwendung wird freigegeben..")
            UnLockApplication()

        End Try

    End Sub

    Private Function GetApplicationFileNames() As IEnumerable(Of String)

        Dim result As New List(Of String)()
        result.Add("Project.mbx")
        result.Add("CynoDor.LicenseInfo.exe")
        result.Add("CynoDor.Management.exe")

        ' Side effect: sets Config.ApplicationPath, which GetFileNameSic, IsInsideApplicationPath,
        ' Extract and the deletion step all rely on; CheckCallingApplicationAndLock calls this
        ' first, so the path is set before the rest runs.
        Config.ApplicationPath = ApplicationInfo.GetInfo.AppPath

        Return result.Select(Function(f) IO.Path.Combine(Config.ApplicationPath, f)).ToList()

    End Function

    ''' <summary>
    ''' Moves each application file to its .sic name, which fails while the file is held open, and
    ''' so detects a running instance. Each file gets up to six attempts with a one-second wait
    ''' after each of the first five failures. A file that does not exist counts as done.
    ''' </summary>
    Private Sub CheckCallingApplicationAndLock()

        Globals.AppInfo.Debug.Write("CynoDor wird geperrt")

        For Each applicationFile As String In GetApplicationFileNames()

            Dim tries As Integer = 0

            While tries < 6

                Try

                    If File.Exists(applicationFile) Then

                        Dim sicFile As String = GetFileNameSic(applicationFile)

                        ' Because OrElse short-circuits, the .sic file is prepared only when the
                        ' first call returns False; the flag is handed to FollowUpFileAfterMove
                        ' after the move.
                        Dim readOnlyAttributeChanged As Boolean = PrepareFileForMove(applicationFile) OrElse PrepareFileForMove(sicFile)

                        InOut.MoveFile(applicationFile, sicFile)

                        FollowUpFileAfterMove(sicFile, readOnlyAttributeChanged)

                    End If

                    ' Setting the counter to 6 ends the retry loop after a successful attempt.
                    tries = 6

                Catch ex As Exception

                    ' With tries at 0 to 4 the attempt is repeated; the sixth failure (tries = 5)
                    ' gives up, and DoWorking turns the exception into an "in use" warning.
                    If tries < 5 Then
                        tries += 1
                        Threading.Thread.Sleep(1000)
                    Else
                        Globals.AppInfo.Debug.Write(applicationFile & ": " & ex.Message)
                        Throw New UnauthorizedAccessException($"Applikation kann nicht aktualisiert werden wegen {applicationFile}.")
                    End If

                End Try

            End While

        Next

    End Sub

    ''' <summary>
    ''' For each zip that carries metainfo, deletes its listed files relative to the application
    ''' path and resets the first-start hint when asked. A failure on one file is logged, sets
    ''' warnings and does not stop the others. A failure outside the per-file block, such as reading
    ''' the metainfo, is rethrown.
    ''' </summary>
    Private Sub DoMetainfoInstructions(zipFiles As IEnumerable(Of String), ByRef warnings As Boolean)

        Try

            For Each zipFile As String In zipFiles

                Dim metaInfo As Metainfo = UpdateClientHelper.GetMetaInfoFromZipFile(zipFile)

                If metaInfo IsNot Nothing Then

                    For Each meta As String In metaInfo.FilesToDelete

                        Dim fileName As String = Path.Combine(Config.ApplicationPath, meta)

                        Try

                            ' Entries that resolve outside the application directory, for example
                            ' "..\Other\x.dll", are not deleted; they are logged and counted as a
                            ' warning.
                            If Not IsInsideApplicationPath(fileName) Then

                                Globals.AppInfo.Protocol.Write(New Exception($"Datei {fileName.Highlight} konnte nicht gelöscht werden."))
                                warnings = True

                            ElseIf InOut.TryDeleteFile(fileName) Then

                                Globals.AppInfo.Debug.Write($"Datei {meta.Highlight} gelöscht.")

                            Else

                                Globals.AppInfo.Protocol.Write(New Exception($"Datei {fileName.Highlight} konnte nicht gelöscht werden."))
                                warnings = True

                            End If

                        Catch ex As Exception

                            Globals.AppInfo.Protocol.Write(New Exception($"Datei {fileName.Highlight} konnte nicht gelöscht werden."))
                            warnings = True

                        End Try

                    Next

                    If metaInfo.ReactivateHint Then

                        ResetHintWindow()

                    End If

                End If

            Next

            Globals.AppInfo.Debug.Write("Files wurden gelöscht.")

        Catch ex As Exception

            Globals.AppInfo.Debug.Write("Fehler beim Löschen: " & ex.Message)

            Throw

        End Try


    End Sub

    Private Sub CreateOrReplaceVersionXml()


        ' Version.xml records only the "Project" component; other components' updates do not
        ' change it.
        Dim project As ComponentConfig = Config.Client.Components.Where(Function(c) c.Name = "Project").FirstOrDefault()
        Dim updateInfos As ViewModel.UpdateInfoModelCollection = UpdateClientHelper.GetUpdateinfosByDownloadedZipfiles(project, Globals.AppInfo.Customer.ID)
        ' Only other components were updated: the project's version in Version.xml stays.
        If updateInfos.Count = 0 Then Exit Sub

        ' The target version is taken from the file name of the first update info and written as
        ' its full display string plus its stage.
        Dim versionNumber As VersionNumber2 = UpdateClientHelper.GetTargetVersionFromFilename(updateInfos.Item(0).Filename)

        Dim versionInfo As New VersionInfo With {.Version = versionNumber.FullDisplay, .Type = versionNumber.Stage.ToString()}
        VersionInfo.Serialize(Config.Client.GetVersionInfoFilename(), versionInfo)


    End Sub

    ''' <summary>
    ''' Reverses the locking step: if no new file took an application file's place, the .sic copy is
    ''' moved back; the .sic file is deleted afterwards. Exceptions are only logged, so the
    ''' exception that DoWorking rethrows from its Catch blocks is kept. Because the Try wraps the
    ''' whole loop, one failure skips the remaining files.
    ''' </summary>
    Private Sub UnLockApplication()

        Try

            For Each applicationFile As String In GetApplicationFileNames()

                Dim sicFile As String = GetFileNameSic(applicationFile)
                Dim readOnlyAttributeChanged As Boolean = PrepareFileForMove(applicationFile) OrElse PrepareFileForMove(sicFile)

                If Not File.Exists(applicationFile) Then
                    InOut.MoveFile(sicFile, applicationFile)
                End If


                FollowUpFileAfterMove(applicationFile, readOnlyAttributeChanged)

                InOut.DeleteFile(sicFile)

            Next

            Globals.AppInfo.Debug.Write("Applikation wurde freigegeben.")

        Catch ex As Exception

            Globals.AppInfo.Protocol.Write(ex)

        End Try

    End Sub


    Private Function IsInsideApplicationPath(fileName As String) As Boolean
        ' An empty application path falls back to the current directory.
        Dim basePath As String = If(String.IsNullOrEmpty(Config.ApplicationPath), Directory.GetCurrentDirectory(), Path.GetFullPath(Config.ApplicationPath))
        ' The trailing separator stops a sibling such as "C:\AppData\x" from matching the base
        ' "C:\App\"; the comparison ignores case.
        basePath = basePath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(fileName)
        Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Example: "C:\App\CynoDor.Management.exe" gives "C:\App\CynoDor.Management.sic", and
    ''' "Project.mbx" gives "Project.sic", always inside Config.ApplicationPath.
    ''' </summary>
    Private Function GetFileNameSic(fileName As String) As String
        Return IO.Path.Combine(Config.ApplicationPath, IO.Path.GetFileNameWithoutExtension(fileName) & ".sic")
    End Function


    ''' <summary>
    ''' For each installable component with at least one downloaded update, extracts the first
    ''' update's zip into the application directory and collects its path. If nothing was extracted,
    ''' the update ends with a warning that the application is current, so the later steps run only
    ''' when there is something to apply.
    ''' </summary>
    Private Function InstallZipFiles() As IEnumerable(Of String)

        Dim result As New List(Of String)()
        Dim hasUpdates As Boolean = False

        For Each configComponent As ComponentConfig In Config.Client.Components

            Dim updateInfos As ViewModel.UpdateInfoModelCollection = UpdateClientHelper.GetUpdateinfosByDownloadedZipfiles(configComponent, Globals.AppInfo.Customer.ID)

            CheckUpdateInfosHistoricizing(updateInfos)

            If updateInfos.Count > 0 Then

                If configComponent.IsInstallable Then

                    Dim zipFile As String = updateInfos.Item(0).FullFilename

                    If Not String.IsNullOrEmpty(zipFile) Then
                        result.Add(zipFile)
                        Extract(zipFile)
                        hasUpdates = True
                    End If

                End If

            End If

        Next

        If Not hasUpdates Then

            Dim notUpdatableMessage As String = $"Die Installation wurde abgebrochen:{Environment.NewLine}Die Anwendung ist aktuell.{Environment.NewLine}(Verzeichnis {Config.ApplicationPath.Highlight})"
            RaiseSetAbortMessage(notUpdatableMessage)

            Throw New WarningException(notUpdatableMessage)

        End If

        Return result


    End Function


    ''' <summary>
    ''' Marks update infos whose component and newest version already have a metadata key in the
    ''' data store as already installed.
    ''' </summary>
    Private Sub CheckUpdateInfosHistoricizing(updateInfos As ViewModel.UpdateInfoModelCollection)

        For Each updateInfo As ViewModel.UpdateInfoModel In updateInfos.Values

            Dim dbVersionKey As String = Config.Client.GetComponentByName(updateInfo.ComponentName).GetDbVersionKey(updateInfo.NewestVersion.StageWithVersion)

            If Globals.AppInfo.ProjektManagementDataStoreBL.GetCynoDorMetaData().Where(Function(m) m.Key = dbVersionKey).FirstOrDefault() IsNot Nothing Then
                updateInfo.FileState = Contracts.Update.UpdateFileStates.HistorizeAlreadyInstalled
            End If

        Next

    End Sub

    Private Sub Extract(zipFilename As String)

        If String.IsNullOrEmpty(zipFilename) Then

            Exit Sub

        End If

        Dim ext As String = Config.Client.GetExtractionDirectory()
        Dim appPath As String = Config.ApplicationPath


        ' Extracts the update files folder of the zip into the extraction directory.
        Dim list As List(Of String) = Zip.Extract(zipFilename, Nothing, Config.Client.UpdateFilesFolder, ext, True, False)

        Dim updatePath As String = IO.Path.Combine(ext, Config.Client.UpdateFilesFolder)

        For Each file As String In list

            Try

                Dim extendedFilePath As String = file ' Zip.Extract gives the full paths of the extracted files
                ' The +1 skips the separator after the update folder. Example: updatePath
                ' "C:\Tmp\Files" and file "C:\Tmp\Files\bin\a.dll" give "bin\a.dll", moved to
                ' appPath\bin\a.dll.
                Dim relativePath As String = file.Substring(updatePath.Length + 1)
                Dim destinationTempFile As String = IO.Path.Combine(appPath, relativePath)

                ' Prevent: CynoDor wird gerade verwendet.
                Dim readOnlyAttributeChanged As Boolean = PrepareFileForMove(destinationTempFile) OrElse PrepareFileForMove(extendedFilePath)

                ' Files at the top level of the update folder go straight into appPath; others get
                ' their subdirectory created first.
                Dim subDir As String = If(relativePath.IsNullOrEmpty(), appPath, IO.Path.Combine(appPath, Path.GetDirectoryName(relativePath)))

                InOut.CreateDirectory(subDir)
                InOut.MoveFile(extendedFilePath, destinationTempFile)

                FollowUpFileAfterMove(destinationTempFile, readOnlyAttributeChanged)

                Globals.AppInfo.Debug.Write($"{file.Replace("/", "\")} extracted.")

            Catch ex As Exception

                Globals.AppInfo.Protocol.Write(New Exception($"{file.Replace("/", "\")} failed : {ex.Message}."))
                ' One failed file aborts the whole update, because DoWorking's general handler
                ' catches this and reports it.
                Throw New Exception("Aktualisierung ist wegen eines Fehlers abgebrochen.", ex)

            End Try

        Next

    End Sub

    Private Sub ResetHintWindow()

        ' Deletes the FirstStart entry for every user, so that the hint window shows again on the
        ' next start.
        Globals.AppInfo.UserAppData_DeleteForAllUsers(UserAppDataKey.FirstStart.ToString())

    End Sub

End Class
