' View model for a screen that lists file paths and database paths from the project management
' data store and adds, edits and deletes them. The constructor loads both lists, and after each
' add or delete the affected list is reloaded from a new short-lived data store context so the
' bound collections match the store. New and edited database paths go through a modal
' DbPathConfigWindow, which fills its fields from the current selection's link source. The current
' selection drives whether the delete and edit commands can run. Deletes ask for confirmation
' first, and a failed save is shown as an info message.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports CynoDor.Gis.TableNames
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Client.PathManagement.View
Imports CynoDor.Project.Management.Client.ProjectManagement.View
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports InfoException = CynoDor.Shared.Error.InfoException
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.Windows.TaskDialog
Imports CynoDor.Shared
Imports CynoDor.Contracts.Gis
Imports CynoDor.Contracts.Management
Imports CynoDor.Project.Management.Client.ProjectManagement.Views.ImageMap

Namespace PathManagement.ViewModel
    Public Class PathManagementVM
        Inherits ViewModelBase

        ''' <summary>
        ''' Used as the name for every file path that the add command creates. It is Public Shared
        ''' and not ReadOnly, so a change affects all instances.
        ''' </summary>
        Public Shared NewDatabasePathBasename As String = "Neuer Pfad"
        ''' <summary>
        ''' Raised with the created row after the file path list has been reloaded, so a handler
        ''' already finds the new item in FilepathItems.
        ''' </summary>
        Public Event ViewNewFilePath(pathrow As FilePath)

        ''' <summary>
        ''' Both lists are loaded here. Store errors are not caught, so they reach whoever creates
        ''' the view model.
        ''' </summary>
        Public Sub New()
            RefreshFilepathItems()
            RefreshDbPathModelBases()
        End Sub

        ''' <summary>
        ''' The fresh path has a new Guid, so the store lookup normally finds nothing and the dialog
        ''' edits dbPath itself. A True dialog result returns dbPath. False or no result returns
        ''' Nothing.
        ''' </summary>
        Public Function OpenDialogForNewDbPath(type As IGis.TableType) As DatabasePath
            Dim dbPath As DatabasePath =
                DatabasePath.CreateDatabasePath(Guid.NewGuid(), String.Empty, "", "")
            ' Always set to Database. The type argument is only passed on to the window.
            dbPath.DatabaseType = IGis.TableType.Database

            Dim result As DatabasePath = GetDbPathModelBase(dbPath.DatabasePathID)
            If IsNothing(result) Then result = dbPath
            ' The dialog gets the link source of the selected entry, or Nothing when no entry is
            ' selected.
            Dim dbLinkSourceFromDbPath = If(IsNothing(SelectedDatabasePath), Nothing, SelectedDatabasePath.DbLinkSource)

            Dim win As New DbPathConfigWindow(result, dbLinkSourceFromDbPath, type)
            ' Makes the dialog owned by the window that contains Owner, so it stays in front of
            ' that window.
            If Owner.IsNotNull() Then win.Owner = Window.GetWindow(Owner)

            If win.ShowDialog Then
                Return dbPath
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Prefers the stored row with the same id and falls back to the passed object if none
        ''' exists. The dialog result is ignored, and DatabaseItems is not reloaded afterwards.
        ''' </summary>
        Public Sub OpenDbPathDialogForEdit(dbPath As DatabasePath)
            Dim result As DatabasePath = GetDbPathModelBase(dbPath.DatabasePathID)
            If IsNothing(result) Then result = dbPath
            Dim dbLinkSourceFromDbPath = If(IsNothing(SelectedDatabasePath), Nothing, SelectedDatabasePath.DbLinkSource)

            Dim win As New DbPathConfigWindow(result, dbLinkSourceFromDbPath)
            If Owner.IsNotNull() Then win.Owner = Window.GetWindow(Owner)
            win.ShowDialog()
        End Sub

        ''' <summary>
        ''' Replaced as a whole by RefreshFilepathItems, so bindings learn of changes only through
        ''' this setter's notification.
        ''' </summary>
        Private _filepathItems As IEnumerable(Of FilePathItem)
        Public Property FilepathItems() As IEnumerable(Of FilePathItem)
            Get
                Return _filepathItems
            End Get
            Set(ByVal value As IEnumerable(Of FilePathItem))
                _filepathItems = value
                RaisePropertyChanged("FilepathItems")
            End Set
        End Property

        Private _selectedFilePath As FilePathItem
        Public Property SelectedFilePath As FilePathItem
            Get
                Return _selectedFilePath
            End Get
            Set(ByVal value As FilePathItem)
                _selectedFilePath = value
                RaisePropertyChanged("SelectedFilePath")
            End Set
        End Property

        ''' <summary>
        ''' Created on first read so RefreshDbPathModelBases can clear it during construction.
        ''' Refreshes refill the same instance, and bindings follow through collection change
        ''' events.
        ''' </summary>
        Private _databaseItems As ObservableCollection(Of DbLinkModelBase)
        Public Property DatabaseItems() As ObservableCollection(Of DbLinkModelBase)
            Get
                If IsNothing(_databaseItems) Then
                    _databaseItems = New ObservableCollection(Of DbLinkModelBase)
                End If
                Return _databaseItems
            End Get
            Set(ByVal value As ObservableCollection(Of DbLinkModelBase))
                _databaseItems = value
                RaisePropertyChanged("DatabaseItems")
            End Set
        End Property

        Private _selectedDatabasePath As DbLinkModelBase
        Public Property SelectedDatabasePath As DbLinkModelBase
            Get
                Return _selectedDatabasePath
            End Get
            Set(ByVal value As DbLinkModelBase)
                _selectedDatabasePath = value
                RaisePropertyChanged("SelectedDatabasePath")
            End Set
        End Property

        ''' <summary>
        ''' Delete and edit can only run while their list has a selection. Add can always run.
        ''' </summary>
        Public ReadOnly Property AddFilePathCommand As ICommand = New ViewModelCommand(Of PathManagementVM)(Me, Function(x) True, Sub(x) ExecuteAddFilePathCommand())
        Public ReadOnly Property DeleteFilePathCommand As ICommand = New ViewModelCommand(Of PathManagementVM)(Me, Function(x) SelectedFilePath IsNot Nothing, Sub(x) ExecuteDeleteFilePathCommand())
        Public ReadOnly Property AddDatabasePathCommand As ICommand = New ViewModelCommand(Of PathManagementVM)(Me, Function(x) True, Sub(x) ExecuteAddDatabasePathCommand())
        Public ReadOnly Property DeleteDatabasePathCommand As ICommand = New ViewModelCommand(Of PathManagementVM)(Me, Function(x) SelectedDatabasePath IsNot Nothing, Sub(x) ExecuteDeleteDatabasePathCommand())
        Public ReadOnly Property EditDatabasePathCommand As ICommand = New ViewModelCommand(Of PathManagementVM)(Me, Function(x) SelectedDatabasePath IsNot Nothing, Sub(x) ExecuteEditDatabasePathCommand())

        Private Sub ExecuteAddFilePathCommand()
            Try
                Dim newPath As FilePath
                ' The business layer object is disposed as soon as the path has been created under
                ' the base name and the application path.
                Using projectManagementBl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                    newPath = projectManagementBl.CreateAndAddFilePath(NewDatabasePathBasename, ApplicationInfo.GetInfo().AppPath)
                End Using
                RefreshFilepathItems()
                RaiseEvent ViewNewFilePath(newPath)
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        Private Sub ExecuteDeleteFilePathCommand()
            Try
                ' The can-execute check normally ensures a selection. Without one, this line
                ' throws and the outer Catch shows the error.
                Dim ControlOPToDelete As FilePath = SelectedFilePath.FilePath
                If Helper.MessageBoxYesNo(
                    $"Möchten Sie den Pfad {ControlOPToDelete.Name.Highlight()} löschen?", title:=Nothing, TaskDialogIcon.Question) = MessageBoxResult.Yes Then
                    ' Macro rows that point at this path block the delete. Exit Sub leaves through
                    ' the Using block, which disposes the context and skips the reload.
                    Using manDbContext As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo().ProjektManagementDataStore
                        '###### Überprüfen, ob Verweise existieren
                        If manDbContext.Macro.Any(Function(m) m.FilePath.FilePathID.CompareTo(ControlOPToDelete.FilePathID) = 0) Then
                            Message.Show(New InfoException("Dieser Pfad wird noch für Makrodateien verwendet." & Environment.NewLine & "Er kann nicht gelöscht werden!"))
                            Exit Sub
                        End If
                        manDbContext.DeleteObject(manDbContext.FilePath.FirstOrDefault(Function(m) m.FilePathID.CompareTo(ControlOPToDelete.FilePathID) = 0))
                        ' Any other save failure is reported as remaining references, and the list
                        ' is still reloaded below.
                        Try
                            manDbContext.SaveChanges()
                        Catch ex As Exception
                            Message.Show(New InfoException("Auf diesen Pfad existieren noch Verweise." & Environment.NewLine & "Er kann nicht gelöscht werden!"))
                        End Try
                    End Using
                    RefreshFilepathItems()
                End If
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        Private Sub ExecuteAddDatabasePathCommand()
            Try
                ' The returned path is ignored. The list is reloaded whether the dialog was
                ' confirmed or cancelled.
                OpenDialogForNewDbPath(IGis.TableType.None)
                RefreshDbPathModelBases()
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        Private Sub ExecuteDeleteDatabasePathCommand()
            Try
                Dim dbLinkSource As IDbLinkSource = SelectedDatabasePath.DbLinkSource
                If Helper.MessageBoxYesNo(
                   $"Möchten Sie den Pfad {dbLinkSource.Name.Highlight()} löschen?", title:=Nothing, TaskDialogIcon.Question) = MessageBoxResult.Yes Then
                    ' Requires the link source to be a DbLinkSourceFromDbPath. Any other type
                    ' throws here, and the outer Catch shows the error.
                    Dim databasePathDeleteId As Guid = DirectCast(dbLinkSource, DbLinkSourceFromDbPath).DatabasePathId
                    Using manDbContext As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo().ProjektManagementDataStore
                        ' Every row carrying this id is deleted in a single save.
                        Dim pathRow = manDbContext.DatabasePath.Where(Function(p) p.DatabasePathID = databasePathDeleteId)
                        For Each p In pathRow
                            manDbContext.DeleteObject(p)
                        Next
                        Try
                            manDbContext.SaveChanges()
                        Catch ex As Exception
                            Message.Show(New InfoException("Auf diesen Pfad existieren noch Verweise. Er kann nicht gelöscht werden!"))
                        End Try
                    End Using
                    RefreshDbPathModelBases()
                End If
            Catch ex As Exception
                Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Public, so it checks for a missing selection itself instead of relying on the command's
        ''' can-execute check.
        ''' </summary>
        Public Sub ExecuteEditDatabasePathCommand()
            If SelectedDatabasePath.IsNull() Then Return

            ' Passes the DatabasePath held by the link source, which the edit dialog then looks up
            ' again by id.
            OpenDbPathDialogForEdit(DirectCast(SelectedDatabasePath.DbLinkSource, DbLinkSourceFromDbPath).LinkSource)
        End Sub

        Private Sub RefreshFilepathItems()
            Using manDbContext As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo().ProjektManagementDataStore
                ' ToList loads the rows, sorted by name, before the context is disposed at End
                ' Using.
                FilepathItems = manDbContext.FilePath.OrderBy(Function(fp) fp.Name).Select(Function(fp) New FilePathItem() With {.FilePath = fp}).ToList()
            End Using
        End Sub

        Private Sub RefreshDbPathModelBases()
            ' Cleared before loading. If the query fails, the list stays empty.
            DatabaseItems.Clear()
            Using manDbContext As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo().ProjektManagementDataStore
                ' The factories are materialized while the context is still open, and each one
                ' supplies the model entry for one DatabasePath.
                Dim dbPathModelsFactories As List(Of DbLinkModelFactory) =
                    manDbContext.DatabasePath.
                        OrderBy(Function(dp) dp.Name).
                        Select(Function(dp) New DbLinkModelFactory With {.DatabasePath = dp}).
                        ToList()

                For Each dbFactory As DbLinkModelFactory In dbPathModelsFactories
                    DatabaseItems.Add(dbFactory.DbPathModel)
                Next
            End Using
        End Sub
        '######################################################################################

        Public Shared Function GetDbPathModelBase(id As Guid) As DatabasePath
            ' Shared, so it can be called without an instance. Count and First each query the
            ' store, and Nothing is returned when no row has the id. The returned entity outlives
            ' its disposed context.
            Using databaseStore As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo().ProjektManagementDataStore
                Dim result As IQueryable(Of DatabasePath)
                result = (From dp In databaseStore.DatabasePath
                          Where dp.DatabasePathID = id
                          Select dp)

                If result.Count = 0 Then Return Nothing
                Return result.First
            End Using
        End Function

    End Class
End Namespace
