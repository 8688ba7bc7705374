' Backs the export dialog: it holds the export settings, the group being exported, and either a
' local directory or a cloud tree node as the target. The constructor starts a background worker
' that builds an ExportDataInitializer for the group. When that worker finishes, its availability
' and default flags fill the checkbox properties, and IsLoading is true until then. Each change to
' ExportName checks whether the target file already exists, directly on disk or asynchronously
' over FTP, and the result switches the OK caption to overwrite. Confirm must be called after the
' user accepts, because only then are the checkbox states written back into ExportSettings.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Input
Imports CynoDor.Project.Management.Client.ImExport.BL
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.[Shared].Tools

Namespace ImExport.ViewModel
    Public Class ExportDlgVM
        Inherits ViewModelBase

#Region "Event"

        ''' <summary>
        ''' Both arguments are ByRef, so a handler can replace the filter instance and report a
        ''' result. ExecuteOpenFilterDialogCommand ignores the result and refreshes the filter
        ''' display afterwards in either case.
        ''' </summary>
        Public Event OpenDialog(ByRef filter As ExportDataFileFilter, ByRef result As Boolean)

#End Region

#Region "Property"

        ' Pfad in dem der Export stattfindet. Bei Localem Ziel ist es der Ordner,
        ' bei Ziel FTP, die Ebene wo der Export hinlaufen soll.
        Private Property ExportPathLocal As DirectoryInfo
        ''' <summary>
        ''' Only consulted when ExportPathLocal is Nothing, since DoesFileExist prefers the local
        ''' target.
        ''' </summary>
        Private Property ExportPathFtp As CloudTreeViewItemModelBase
        Private Property ExportSettings As ExportSettings
        Private Property GroupToExport As Group
        Public Property DataFileFilter As ExportDataFileFilter

        ''' <summary>
        ''' Both existence checks combine this name with the target path to build the file location
        ''' they test.
        ''' </summary>
        Public ReadOnly Property Filename As String
            Get
                Return ExportSettings.Filename
            End Get
        End Property


        Private _isOkEnabled As Boolean = True
        Public Property IsOkEnabled As Boolean
            Get
                Return _isOkEnabled
            End Get
            Set(value As Boolean)
                _isOkEnabled = value
                RaisePropertyChanged(Function() IsOkEnabled)
            End Set
        End Property

        Private _isLoading As Boolean
        Public Property IsLoading As Boolean
            Get
                Return _isLoading
            End Get
            Set(value As Boolean)
                _isLoading = value
                RaisePropertyChanged(Function() IsLoading)
            End Set
        End Property


        ''' <summary>
        ''' The caption follows the last existence check. The IsExportNameExisting setter raises the
        ''' change notification for this property, so the button label updates without a separate
        ''' trigger.
        ''' </summary>
        Public ReadOnly Property OkButtonDescription As String
            Get
                If IsExportNameExisting Then
                    Return "Überschreiben"
                Else
                    Return "Exportieren"
                End If
            End Get
        End Property

        Public Property ExportName As String
            Get
                Return ExportSettings.ExportName
            End Get
            Set(value As String)
                ' The value is stored in the settings before the check runs, because the checks
                ' read Filename from the same settings object.
                ExportSettings.ExportName = value
                DoesFileExist()
                RaisePropertyChanged(Function() ExportName)
            End Set
        End Property

        Public Property ExportZipPassword As String
            Get
                Return ExportSettings.ExportZipPassword
            End Get
            Set(value As String)
                ExportSettings.ExportZipPassword = value
                RaisePropertyChanged(Function() ExportZipPassword)
            End Set
        End Property

        Private _isExportNameExisting As Boolean
        Public Property IsExportNameExisting As Boolean
            Get
                Return _isExportNameExisting
            End Get
            Private Set(value As Boolean)
                _isExportNameExisting = value
                RaisePropertyChanged(Function() IsExportNameExisting)
                RaisePropertyChanged(Function() OkButtonDescription)
            End Set
        End Property

        Private _doExportGroup As Boolean = True
        Public Property DoExportGroup As Boolean
            Get
                Return _doExportGroup
            End Get
            Set(value As Boolean)
                _doExportGroup = value
                RaisePropertyChanged(Function() DoExportGroup)
            End Set
        End Property


        Private _hasDbMacros As Boolean
        Public Property HasDbMacros As Boolean
            Get
                Return _hasDbMacros
            End Get
            Private Set(value As Boolean)
                _hasDbMacros = value
                RaisePropertyChanged(Function() HasDbMacros)
            End Set
        End Property

        Private _doExportDbMacros As Boolean
        Public Property DoExportDbMacros As Boolean
            Get
                Return _doExportDbMacros
            End Get
            Set(value As Boolean)
                ' The guard skips redundant work. Turning DB macros off also clears file macros.
                ' HasFileMacros is re-raised because its getter depends on this flag.
                If _doExportDbMacros <> value Then
                    _doExportDbMacros = value
                    If _doExportDbMacros = False Then
                        DoExportFileMacros = False
                    End If
                    RaisePropertyChanged(Function() DoExportDbMacros)
                    RaisePropertyChanged(Function() HasFileMacros)
                End If
            End Set
        End Property


        Private _hasFileMacros As Boolean
        Public Property HasFileMacros As Boolean
            Get
                ' File macros count as available only while DB macros are selected. For example,
                ' _hasFileMacros True with DoExportDbMacros False yields False.
                Return _hasFileMacros AndAlso DoExportDbMacros
            End Get
            Private Set(value As Boolean)
                _hasFileMacros = value
                RaisePropertyChanged(Function() HasFileMacros)
            End Set
        End Property


        Private _doExportFileMacros As Boolean
        Public Property DoExportFileMacros As Boolean
            Get
                Return _doExportFileMacros
            End Get
            Set(value As Boolean)
                If _doExportFileMacros <> value Then
                    _doExportFileMacros = value
                    RaisePropertyChanged(Function() DoExportFileMacros)
                End If
            End Set
        End Property

        Private _hasConfig As Boolean
        Public Property HasConfig As Boolean
            Get
                Return _hasConfig
            End Get
            Private Set(value As Boolean)
                _hasConfig = value
                RaisePropertyChanged(Function() HasConfig)
            End Set
        End Property

        Private _doExportConfig As Boolean
        Public Property DoExportConfig As Boolean
            Get
                Return _doExportConfig
            End Get
            Set(value As Boolean)
                _doExportConfig = value
                RaisePropertyChanged(Function() DoExportConfig)
            End Set
        End Property

        Private _hasData As Boolean
        Public Property HasData As Boolean
            Get
                Return _hasData
            End Get
            Private Set(value As Boolean)
                _hasData = value
                RaisePropertyChanged(Function() HasData)
                RaisePropertyChanged(Function() IsExportTabFilesEnabled)
            End Set
        End Property

        Private _doExportTabFiles As Boolean
        Public Property DoExportTabFiles As Boolean
            Get
                Return _doExportTabFiles
            End Get
            Set(value As Boolean)
                _doExportTabFiles = value
                RaisePropertyChanged(Function() DoExportTabFiles)
                ' Keeps the rule that a data folder export implies tab files. Unchecking tab files
                ' clears DoExportDataFolder, whose setter then re-raises IsExportTabFilesEnabled.
                If DoExportDataFolder AndAlso Not _doExportTabFiles Then
                    DoExportDataFolder = False
                End If
            End Set
        End Property

        Private _doExportDataFolder As Boolean
        Public Property DoExportDataFolder As Boolean
            Get
                Return _doExportDataFolder
            End Get
            Set(value As Boolean)
                _doExportDataFolder = value
                ' Forcing tab files on here does not bounce back, because the DoExportTabFiles
                ' setter only clears the folder flag when tab files are off.
                If value Then
                    DoExportTabFiles = value
                End If
                RaisePropertyChanged(Function() DoExportDataFolder)
                RaisePropertyChanged(Function() IsExportTabFilesEnabled)
            End Set
        End Property

        ''' <summary>
        ''' The tab files option is locked while the data folder is selected, since that choice
        ''' already forces tab files on. It is also locked when the group has no data.
        ''' </summary>
        Public ReadOnly Property IsExportTabFilesEnabled As Boolean
            Get
                Return HasData AndAlso Not DoExportDataFolder
            End Get
        End Property

#End Region

#Region "Command"

        Private _openFilterDialogCommand As ICommand
        Public ReadOnly Property OpenFilterDialogCommand As ICommand
            Get
                ' Created on first access. The filter dialog can only be opened while the data
                ' folder export is selected.
                If _openFilterDialogCommand.IsNull Then _openFilterDialogCommand = New ViewModelCommand(Of ExportDlgVM)(Me, Function() DoExportDataFolder, Sub() ExecuteOpenFilterDialogCommand())
                Return _openFilterDialogCommand
            End Get
        End Property


#End Region

#Region "Workflow/Execute"

        Private _loadingItem As List(Of String)
        Public ReadOnly Property LoadingItem As List(Of String)
            Get
                ' Placeholder entry for the view to show while the initializer is still loading.
                If _loadingItem.IsNull Then _loadingItem = New List(Of String) From {"Details werden ermittelt..."}
                Return _loadingItem
            End Get
        End Property

        ''' <summary>
        ''' Group-dependent options are masked with DoExportGroup. For example, DoExportConfig True
        ''' with DoExportGroup False stores False. Tab files, the data folder and the filter are
        ''' copied as they stand.
        ''' </summary>
        Public Sub Confirm()
            With ExportSettings
                .DoExportGroup = DoExportGroup
                .DoExportMacros = DoExportDbMacros AndAlso DoExportGroup
                .DoExportFileMacros = DoExportFileMacros AndAlso DoExportGroup
                .DoExportConfig = DoExportConfig AndAlso DoExportGroup
                .DatafileFilter = DataFileFilter
                .DoExportTabFiles = DoExportTabFiles
                .DoExportDataFolder = DoExportDataFolder
            End With

        End Sub


        ''' <summary>
        ''' The completed handler sets IsLoading back to False, including when no initializer was
        ''' produced.
        ''' </summary>
        Private Sub GetExportDataAsync()
            Dim worker = New BackgroundWorker
            AddHandler worker.DoWork, AddressOf Worker_GetExportData
            AddHandler worker.RunWorkerCompleted, AddressOf Worker_GetImExportDataCompleted
            worker.RunWorkerAsync()
            IsLoading = True
        End Sub


        ''' <summary>
        ''' The local directory takes priority. The FTP check runs only when no local directory was
        ''' given.
        ''' </summary>
        Private Sub DoesFileExist()
            If ExportPathLocal.IsNotNull Then
                DoesLocalFileExist()
            Else
                DoesFtpFileExist()
            End If
        End Sub

        Private Function DoesLocalFileExist() As Boolean
            ' GetFiles serves only as an access probe. An UnauthorizedAccessException becomes an
            ' InfoException thrown to the caller, which is the ExportName setter, while other
            ' errors are only displayed.
            If ExportPathLocal.Exists Then
                'We need the try catch to test the access rights
                Try
                    ExportPathLocal.GetFiles()
                Catch ex As UnauthorizedAccessException
                    Throw New Global.CynoDor.[Shared].[Error].InfoException($"Sie haben keine Berechtigung in das Verzeichnis {ExportPathLocal.FullName.Highlight} zu exportieren.")
                Catch ex As Exception
                    Fehler.Message.Show(ex)
                End Try

            End If

            Try
                ' An exception here, for instance from characters in the name that a path cannot
                ' hold, disables OK until a later name passes this block.
                Dim filePath = Path.Combine(ExportPathLocal.FullName, Filename)
                IsExportNameExisting = File.Exists(filePath)
                IsOkEnabled = True
            Catch ex As Exception
                Fehler.Message.Show(New Global.CynoDor.[Shared].[Error].InfoException("Ungültiger Dateiname: " & ex.Message))
                IsOkEnabled = False
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Incremented for each FTP check so that late results from superseded checks can be
        ''' recognised.
        ''' </summary>
        Private _ftpCheckVersion As Integer

        Private Sub DoesFtpFileExist()
            ' Cleared in Checker_Finished, including when the check fails.
            IsLoading = True
            Dim ftpPath As String
            ' A server-level node supplies only its name as the root of the path.
            If TypeOf ExportPathFtp Is CloudServerTreeViewItemModel Then
                'The ExportPathFtp contains only the CloudServerName when the new ftp folder is active
                ftpPath = Path.Combine(ExportPathFtp.Name, Filename).Replace("\", "/")
            Else
                ' Path.Combine uses backslashes, and these are turned into FTP separators. For
                ' example, "dir" and "a.zip" become "dir/a.zip".
                ftpPath = Path.Combine(ExportPathFtp.FullPath, Filename).Replace("\", "/")
            End If

            Dim ftpHelper = New FtpHelper("", ftpPath, ExportPathFtp.CloudPath.Username, ExportPathFtp.CloudPath.PasswordDecrypt, ExportPathFtp.CloudPath.UseSSL, ExportPathFtp.CloudPath.UsePassive)
            ' Each check creates its own helper and handler. Only the most recently started
            ' check sets IsExportNameExisting.
            _ftpCheckVersion += 1
            ' Each handler captures its own version number. If checks 1 and 2 are started and
            ' check 1 reports last, its result is dropped and IsExportNameExisting keeps check 2's
            ' answer.
            Dim checkVersion = _ftpCheckVersion
            AddHandler ftpHelper.Finished, Sub(args)
                                               If checkVersion = _ftpCheckVersion Then Checker_Finished(args)
                                           End Sub
            ftpHelper.IsFileExistingAsync()
        End Sub

        Private Sub ExecuteOpenFilterDialogCommand()
            Dim result As Boolean
            ' The view may replace DataFileFilter through the ByRef argument. The refresh then
            ' applies to whichever instance is current.
            RaiseEvent OpenDialog(DataFileFilter, result)
            DataFileFilter.RefreshFilterDisplay()
        End Sub


#End Region

#Region "Backgroundworker"

#Region "Worker_GetImExportData"

        Private Sub Worker_GetExportData(sender As Object, e As DoWorkEventArgs)
            IsLoading = True
            ' The initializer is constructed on the worker thread. The completed handler receives
            ' it through e.Result.
            e.Result = New ExportDataInitializer(GroupToExport)
        End Sub

        Private Sub Worker_GetImExportDataCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            ' Flags are applied in a fixed order: DoExportDbMacros before DoExportFileMacros.
            ' Setting DB macros to False clears file macros, and the file macros value from the
            ' initializer must be applied afterwards to stand.
            Dim exportInitializer = TryCast(e.Result, ExportDataInitializer)
            If exportInitializer.IsNotNull Then

                With exportInitializer
                    DoExportGroup = True
                    HasDbMacros = .HasDbMacros
                    DoExportDbMacros = .DoExportDbMacros
                    HasFileMacros = .HasFileMacros
                    DoExportFileMacros = .DoExportFileMacros
                    HasConfig = .HasConfig
                    DoExportConfig = .DoExportConfig
                    HasData = .HasData
                    DoExportTabFiles = .DoExportTabFiles
                End With
            End If
            ' Reached whether or not an initializer came back, so the loading state always ends.
            IsLoading = False
        End Sub

#End Region

#End Region

#Region "Checker"

        ''' <summary>
        ''' The Finally block clears IsLoading even when showing the error fails or the result
        ''' cannot be cast.
        ''' </summary>
        Private Sub Checker_Finished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
            Try
                If e.Error.IsNotNull Then
                    Fehler.Message.Show(e.Error)
                Else
                    IsExportNameExisting = CType(e.Result, Boolean)
                End If
            Finally
                IsLoading = False
            End Try
        End Sub

#End Region

#Region "Ctor"

        ''' <summary>
        ''' The background worker is started before DataFileFilter exists. Both the worker and the
        ''' filter are built from the same group.
        ''' </summary>
        Public Sub New(group As Group, settings As ExportSettings, pathLocal As DirectoryInfo, pathFtp As CloudTreeViewItemModelBase)
            ExportSettings = settings
            ExportPathLocal = pathLocal
            ExportPathFtp = pathFtp
            GroupToExport = group

            GetExportDataAsync()
            DataFileFilter = New ExportDataFileFilter(GroupToExport)
        End Sub

#End Region

    End Class
End Namespace
