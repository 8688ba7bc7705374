Imports System.ComponentModel
Imports System.Windows.Data
Imports System.Windows.Input
Imports CynoDor.Project.Management.Shared.Serializer
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.UpdateBaseLib.ViewModel

Namespace Update.ViewModel
''' <summary>
''' The update panel: lists the updates the update service offers for this installation and
''' downloads them; closing is locked while files are downloaded.
''' </summary>
Public Class UpdateInfoControlModel
    Inherits ViewModelBase

    Public Event DoCloseWindow()
    Public Event DoLockWindowForWait()
    Public Event DoUnlockWindow()
    Public Event DoLockClosingForm()
    Public Event DoUnlockClosingForm()

    Private _runningDownloads As Integer

    Private _worker As CynoDorUpdateWorker
    Private ReadOnly Property Worker As CynoDorUpdateWorker
        Get
            If _worker.IsNull Then
                _worker = New CynoDorUpdateWorker(ApplicationInfo.GetInfo().Config.UpdateStage)
                AddHandler _worker.DoDownloadFile, AddressOf Worker_DoDownloadFile
            End If
            Return _worker
        End Get
    End Property

    Private _updateInfos As UpdateInfoModelCollection
    Public Property UpdateInfos As UpdateInfoModelCollection
        Get
            Return _updateInfos
        End Get
        Set(value As UpdateInfoModelCollection)
            _updateInfos = value
            RaisePropertyChanged("UpdateInfos")
        End Set
    End Property

    Private _downloadCommand As ICommand
    Public ReadOnly Property DownloadCommand As ICommand
        Get
            If _downloadCommand.IsNull Then
                _downloadCommand = New ViewModelCommand(Of UpdateInfoControlModel)(Me, Function() UpdateInfos.IsNotNull AndAlso UpdateInfos.Count > 0 AndAlso _runningDownloads = 0, AddressOf Download)
            End If
            Return _downloadCommand
        End Get
    End Property

    ''' <summary>
    ''' Asks the update service again (server and database of the SQL Server configuration).
    ''' </summary>
    Public Sub Refresh()
        RaiseEvent DoLockWindowForWait()
        Try
            With CType(ApplicationInfo.GetInfo().DbConfig(False), SqlServer)
                Worker.Init(True, ApplicationInfo.GetInfo().AppName, ApplicationInfo.GetInfo().Customer.ID, .Server, .Database)
            End With
            Dim list = Worker.GetAvailableUpdateInfos()
            Worker.SetUpdateState(list)
            UpdateInfos = list
            SetStatusText(If(list.Count = 0, "Keine Updates verfügbar.", $"{list.Count} Updates verfügbar."), StatusTextTypeEnum.Success)
        Catch ex As Exception
            SetStatusText(ex.Message, StatusTextTypeEnum.Error)
            Fehler.Protocol.Write(ex)
        Finally
            RaiseEvent DoUnlockWindow()
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the list by version, newest first, once the view holds it.
    ''' </summary>
    Public Sub FinishUpdateInfosLoading()
        Dim view = CollectionViewSource.GetDefaultView(UpdateInfos)
        If view.IsNotNull AndAlso view.SortDescriptions.Count = 0 Then
            view.SortDescriptions.Add(New SortDescription("NewestVersion", ListSortDirection.Descending))
        End If
    End Sub

    Private Sub Download()
        Try
            Worker.DownloadSeparately(UpdateInfos)
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The window may not close while any file is still being downloaded.
    ''' </summary>
    Private Sub Worker_DoDownloadFile(downloader As FileDownloader)
        If _runningDownloads = 0 Then RaiseEvent DoLockClosingForm()
        _runningDownloads += 1
        AddHandler downloader.RunWorkerCompleted, AddressOf Downloader_Completed
        downloader.RunWorkerAsync()
    End Sub

    Private Sub Downloader_Completed(sender As Object, e As RunWorkerCompletedEventArgs)
        _runningDownloads -= 1
        ' DoWorking catches a failed download into Result; e.Error stays Nothing.
        Dim downloadError As Exception = TryCast(e.Result, Exception)
        If downloadError IsNot Nothing Then Fehler.Message.Show(downloadError)
        If _runningDownloads = 0 Then
            RaiseEvent DoUnlockClosingForm()
            SetStatusText("Download abgeschlossen.", StatusTextTypeEnum.Success)
        End If
    End Sub
End Class
End Namespace
