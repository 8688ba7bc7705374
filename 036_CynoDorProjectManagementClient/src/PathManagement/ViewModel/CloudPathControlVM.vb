' Backs the list of cloud paths: it loads the CloudPathVI items once, tracks the selected one, and
' offers add, edit and delete commands. Add and edit don't show a window themselves. They raise
' OpenDialog, and its handler shows the dialog and writes the outcome back through the ByRef
' result argument. Add appends the new item only when that result is True. Delete removes the
' matching rows from the data store and saves, and only then drops the item from the list and
' clears the selection.
Imports CynoDor.Project.Management.Shared

Namespace PathManagement.ViewModel

  Public Class CloudPathControlVM
    Inherits SharedUi.ViewModel.ViewModelBase

    Private _cloudPaths As ObjectModel.ObservableCollection(Of CloudPathVI)
    Private _selectedCloudPath As CloudPathVI

    Private _addCloudPathCommand As System.Windows.Input.ICommand
    Private _deleteCloudPathCommand As System.Windows.Input.ICommand
    Private _editCloudPathCommand As System.Windows.Input.ICommand

    ''' <summary>
    ''' Both arguments are ByRef, so a handler can replace the item and set result; if no handler
    ''' sets it, result stays False.
    ''' </summary>
    Public Event OpenDialog(ByRef path As CloudPathVI, ByRef result As Boolean)

    Public ReadOnly Property CloudPaths As ObjectModel.ObservableCollection(Of CloudPathVI)
      Get
        ' Loaded on first read and cached, so later reads return the same collection and the
        ' commands' adds and removes show up in the bound view.
        If _cloudPaths.IsNull Then
          _cloudPaths = CloudPathVI.GetCloudPaths
        End If
        Return _cloudPaths
      End Get
    End Property

    Public Property SelectedCloudPath As CloudPathVI
      Get
        Return _selectedCloudPath
      End Get
      Set(value As CloudPathVI)
        _selectedCloudPath = value
        RaisePropertyChanged(Function() SelectedCloudPath)
      End Set
    End Property

    Public ReadOnly Property AddCloudPathCommand As System.Windows.Input.ICommand
      Get
        If _addCloudPathCommand.IsNull Then
          _addCloudPathCommand = New SharedUI.Commands.ViewModelCommand(Of CloudPathControlVM)(Me, Function() True, AddressOf ExecuteAddCloudPathCommand)
        End If
        Return _addCloudPathCommand
      End Get
    End Property

    Private Sub ExecuteAddCloudPathCommand()
      Try
        Using dataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
          ' A fresh record with a new Guid and FTP as its starting type; it joins the list only if
          ' the dialog reports True.
          Dim newPath = ManagementData.CloudPath.CreateCloudPath(Guid.NewGuid)
          newPath.Type = CloudPathType.FTP
          Dim path = New CloudPathVI(newPath)
          If OpenCloudPathDialog(path) = True Then
            _cloudPaths.Add(path)
          End If
        End Using
      Catch ex As Exception
        Fehler.Message.Show(ex)
      End Try
    End Sub

    Public ReadOnly Property DeleteCloudPathCommand As System.Windows.Input.ICommand
      Get
        If _deleteCloudPathCommand.IsNull Then
          _deleteCloudPathCommand = New SharedUI.Commands.ViewModelCommand(Of CloudPathControlVM)(Me, Function() SelectedCloudPath.IsNotNull, AddressOf ExecuteDeleteCloudPathCommand)
        End If
        Return _deleteCloudPathCommand
      End Get
    End Property

    Private Sub ExecuteDeleteCloudPathCommand()
      Try
        ' Returns quietly with no selection, even though CanExecute already requires one.
        If Me.SelectedCloudPath.IsNull Then Return
        Dim msg = $"Möchten Sie den Eintrag {Me.SelectedCloudPath.Name.Highlight} löschen?"
        If Helper.MessageBoxYesNo(msg, title:=Nothing, SharedUI.Windows.TaskDialog.TaskDialogIcon.Question) <> System.Windows.MessageBoxResult.Yes Then Return

        Using dataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
          ' Every stored row with the selected item's id is marked for deletion; nothing is
          ' removed until SaveChanges.
          For Each path In dataStore.CloudPath.Where(Function(p) p.CloudPathID = Me.SelectedCloudPath.CloudPathId)
            dataStore.DeleteObject(path)
          Next
          ' Any save failure is reported as the path still being referenced. The method then
          ' returns before touching the list, so the list and the selection stay as they were.
          Try
            dataStore.SaveChanges()
          Catch ex As Exception
            Fehler.Message.Show(New Exception("Auf diesen Pfad existieren noch Verweise. Er kann nicht gelöscht werden!"))
            Return
          End Try
          _cloudPaths.Remove(Me.SelectedCloudPath)
          Me.SelectedCloudPath = Nothing
        End Using
      Catch ex As Exception
        Fehler.Message.Show(ex)
      End Try
    End Sub

    Public ReadOnly Property EditCloudPathCommand As System.Windows.Input.ICommand
      Get
        If _editCloudPathCommand.IsNull Then
          _editCloudPathCommand = New SharedUI.Commands.ViewModelCommand(Of CloudPathControlVM)(
            Me,
            Function() Me.SelectedCloudPath IsNot Nothing,
            AddressOf ExecuteEditCloudPathCommand)
        End If
        Return _editCloudPathCommand
      End Get
    End Property

    Public Sub ExecuteEditCloudPathCommand()
      ' The dialog's True or False result is ignored here; the selected item itself is handed to
      ' the handler.
      If Me.SelectedCloudPath.IsNotNull Then OpenCloudPathDialog(Me.SelectedCloudPath)
    End Sub

    ''' <summary>
    ''' Raises OpenDialog synchronously and returns whatever the handler stored in res, or False
    ''' when no handler set it.
    ''' </summary>
    Private Function OpenCloudPathDialog(cp As CloudPathVI) As Boolean
      Dim res As Boolean
      RaiseEvent OpenDialog(cp, res)
      Return res
    End Function

  End Class

End Namespace
