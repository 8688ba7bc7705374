Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports CynoDor.UpdateBaseLib.Progressing.Model

Namespace ViewModel
    ''' <summary>
    ''' Downloads one update file into the component's download folder and reports progress on a
    ''' scale of 0 to 100.
    ''' </summary>
    Public Class FileDownloader
        Inherits ProgressBarWorkerBase

#Region "Constructors"
        Public Sub New(file As Uri, componentName As String, index As Integer)
            Me.FileToDownload = file
            Me.ComponentName = componentName
            Me.IndexOfUpdateInfo = index
        End Sub
#End Region

#Region "Properties"
        Public Property FileToDownload As Uri
        Public Property ComponentName As String
        Public Property IndexOfUpdateInfo As Integer
        Public Property DestinationFile As String
        Public Property DestinationFolder As String
#End Region

#Region "Methods"

        Protected Overrides Sub DoWorking()
            Try
                ' The maximum of 100 matches the 0 to 100 range of ProgressPercentage.
                RaiseProgressStart(100, String.Format("Datei {0} wird heruntergeladen", Path.GetFileName(FileToDownload.LocalPath).Highlight))

                Using wc As New WebClient

                    ' Den CompletedHandler anmelden.
                    AddHandler wc.DownloadProgressChanged, AddressOf wc_DownloadProgressChanged
                    AddHandler wc.DownloadFileCompleted, AddressOf wc_DownloadCompleted

                    ' Zieldateipfad anlegen
                    Dim targetFile As String
                    Dim dlDirectory As String = Config.Client.GetDownloadDirectory(Me.ComponentName)
                    ' Only the last segment of the URI path is kept, e.g. /pkg/setup.zip becomes
                    ' setup.zip inside dlDirectory.
                    targetFile = Path.Combine(dlDirectory, Path.GetFileName(FileToDownload.LocalPath))

                    ' Download starten!
                    If Not Directory.Exists(dlDirectory) Then
                        Directory.CreateDirectory(dlDirectory)
                    End If
                    ' Progress and completion arrive through the handlers; the worker waits here
                    ' until the file is complete (a transfer error is thrown from Wait).
                    wc.DownloadFileTaskAsync(FileToDownload, targetFile).Wait()

                    ' Write Properties
                    '-----------------
                    DestinationFile = targetFile
                    DestinationFolder = dlDirectory
                End Using

                Globals.GetInfo.Debug.Write("Download beendet.", Nothing)
            Catch ex As Exception
                ' Errors while starting and transfer errors arrive here; wc_DownloadCompleted has
                ' already deleted a partly downloaded file.
                Throw New Exception("Download ist wegen eines Fehlers abgebrochen.", ex)
            End Try
        End Sub

        Private Sub wc_DownloadCompleted(sender As Object, e As AsyncCompletedEventArgs)
            ' Wenn der Vorgang fehlerhaft beendet wurde, Datei löschen!
            '----------------------------------------------------------
            If Not IsNothing(e.Error) Then
                ' Rebuilds the same path as targetFile in DoWorking, so GetDownloadDirectory must
                ' give the same folder again.
                Dim dlFile As String = Path.Combine(Config.Client.GetDownloadDirectory(Me.ComponentName), Path.GetFileName(FileToDownload.LocalPath))

                ' Wenn die Datei vorhanden ist, löschen.
                If File.Exists(dlFile) Then
                    Dim downloadedFile As New System.IO.FileInfo(dlFile)

                    ' ReadOnly entfernen.
                    If downloadedFile.IsReadOnly Then
                        ' File.Delete throws on a read-only file, so the attribute is cleared
                        ' first.
                        downloadedFile.IsReadOnly = False
                    End If

                    ' Datei löschen.
                    File.Delete(dlFile)

                End If

                ' Fehler melden und den Vorgang beenden, damit niemand weiter wartet.
                Globals.GetInfo.Debug.Write(String.Format("Download ist wegen eines Fehlers abgebrochen: {0}", e.Error.Message), Nothing)
                RaiseProgressComplete()
            Else
                ' Wenn der Download beendet ist, wird er als Complete markiert.
                RaiseProgressComplete()
            End If
        End Sub

        Private Sub wc_DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs)
            ' Übertrage den ChangeProgress des WebClients auf den ChangeProgress des ProgressBarWorkers.
            RaiseProgressIncrease(e.ProgressPercentage)
        End Sub
#End Region

    End Class
End Namespace
