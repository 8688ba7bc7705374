' Lets the user pick one stored file path and, optionally, a raster table entry beneath it through
' a table browser. The constructor loads the paths from the data store into PathList, and
' selection changes in its default collection view are copied into CurrentPath. The OK command is
' enabled only while CurrentPath is set. Running it either closes at once or first runs the
' browser, which fills RelativePath, and then raises CloseDialog with the outcome.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports CynoDor.Project.Management.Shared
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.GroupManagement

Namespace PathManagement.ViewModel


    Public Class PathChooserWindowVM
        Inherits ViewModelBase

        ''' <summary>
        ''' Raised once per OK execution. The argument is False if the browser was cancelled or
        ''' returned no selection list.
        ''' </summary>
        Public Event CloseDialog(ByVal dlgOk As Boolean)
        Private _okCommand As ViewModelCommand(Of PathChooserWindowVM)
        Public ReadOnly Property OkCommand As ICommand
            Get
                If _okCommand Is Nothing Then
                    ' The command is created on first access and reused afterwards. CanOkExecute
                    ' enables it only while a path is current.
                    _okCommand = New ViewModelCommand(Of PathChooserWindowVM)(Me, AddressOf CanOkExecute, AddressOf OkExecute)
                End If
                Return _okCommand
            End Get
        End Property

        Public Sub New(pShowTableBrowserOnExit As Boolean)
            Me.ShowTableBrowserOnExit = pShowTableBrowserOnExit
            ' Loading here means the list already exists when a view binds to this object.
            Refresh()
        End Sub

        Private Property ShowTableBrowserOnExit As Boolean
        Dim _pathList As List(Of FilePath)
        Public Property PathList As List(Of FilePath)
            Get
                Return _pathList
            End Get
            Set(ByVal value As List(Of FilePath))
                ' Detaching from the old view first stops a replaced list from still updating
                ' CurrentPath.
                If _pathListView IsNot Nothing Then
                    RemoveHandler _pathListView.CurrentChanged, AddressOf PathCurrentChanged
                End If
                _pathList = value
                _pathListView = CollectionViewSource.GetDefaultView(_pathList)
                ' The handler is attached only after this move, so the move does not set
                ' CurrentPath. OK stays disabled until the selection changes.
                _pathListView.MoveCurrentToFirst()
                AddHandler _pathListView.CurrentChanged, AddressOf PathCurrentChanged
                RaisePropertyChanged("PathList")
            End Set
        End Property

        Private _pathListView As CollectionView

        Dim _loadingMsg As List(Of String)
        Public Property LoadingMsg As List(Of String)
            Get
                If _loadingMsg Is Nothing Then
                    _loadingMsg = New List(Of String)
                    _loadingMsg.Add("Lade Pfade ...")
                End If
                Return _loadingMsg
            End Get
            Set(ByVal value As List(Of String))
                _loadingMsg = value
            End Set
        End Property

        Dim _currentPath As FilePath
        Public Property CurrentPath As FilePath
            Get
                Return _currentPath
            End Get
            Set(ByVal value As FilePath)
                _currentPath = value
                RaisePropertyChanged("CurrentPath")
            End Set
        End Property


        Dim _relativePath As String = ""
        ReadOnly Property RelativePath As String
            Get
                Return _relativePath
            End Get
        End Property

        Dim _datastoreBl As ProjektManagementDataStoreBL
        Private ReadOnly Property DataStoreBl As ProjektManagementDataStoreBL
            Get
                If _datastoreBl Is Nothing Then
                    ' Fetched on first use and cached for later calls.
                    _datastoreBl = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                End If
                Return _datastoreBl
            End Get
        End Property


        Private Sub Refresh()
            PathList = DataStoreBl.GetFilePath().ToList()
        End Sub


        Private Sub PathCurrentChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' A null current item (before the first or after the last position) leaves CurrentPath
            ' at its last value.
            If _pathListView.CurrentItem IsNot Nothing Then
                Me.CurrentPath = CType(_pathListView.CurrentItem, FilePath)
            End If
        End Sub

        Private Function CanOkExecute(ByVal obj As Object) As Boolean
            Return CurrentPath IsNot Nothing
        End Function

        Private Sub OkExecute(ByVal obj As Object)
            Dim dlgOk As Boolean
            If ShowTableBrowserOnExit Then
                ExecuteBrowseDirectory(dlgOk)
            Else
                dlgOk = True
            End If
            RaiseEvent CloseDialog(dlgOk)
        End Sub
        Private Sub ExecuteBrowseDirectory(ByRef dlgOk As Boolean)
            Dim tb As TableBrowser = New TableBrowser(TableTypeEnum.RASTER, CurrentPath)
            ' A null dialog result counts as a cancel through GetValueOrDefault.
            dlgOk = tb.ShowDialog().GetValueOrDefault()
            If dlgOk Then
                If tb.SelectedItems IsNot Nothing Then
                    ' With an empty selection list, dlgOk stays True and _relativePath keeps its
                    ' previous value. Only the first selected item is used.
                    If tb.SelectedItems.Count > 0 Then
                        _relativePath = DataStoreBl.GetRelativePath(CurrentPath, tb.SelectedItems.First().FileName)
                    End If
                Else
                    ' A missing selection list is handled like a cancel. Clearing CurrentPath also
                    ' disables the OK command.
                    dlgOk = False
                    _relativePath = ""
                    CurrentPath = Nothing
                End If
            Else
                _relativePath = ""
                CurrentPath = Nothing
            End If
        End Sub
    End Class
End Namespace
