Imports System.IO
Imports CynoDor.Project.Management.Client.Controls.FileExplorer.ViewModel
Imports CynoDor.Project.Management.Client.PathManagement.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace GroupManagement.ViewModel
  ''' <summary>
  ''' View model of the table browser: the files of a directory below a managed file path (by the
  ''' chosen file filter) or the tables of a database path, and the entries the user selects.
  ''' Filters are given as "Label#pattern;pattern|Label#pattern".
  ''' </summary>
  Public Class TableBrowserVM
    Inherits ViewModelBase

    Public Event OpenDialog(ByRef path As FilePathVI, ByRef result As Boolean)

    ''' <summary>
    ''' The filter the browser's constructors select with "Table": MapInfo tables.
    ''' </summary>
    Private Const TableFilter As String = "Tabellen (*.tab)#*.tab"

    Private ReadOnly _owner As TableBrowser
    Private ReadOnly _mode As TableBrowserMode
    Private ReadOnly _filters As New Dictionary(Of String, String)

#Region "Constructors"
    Public Sub New(initialTable As Table, fileFilters As String, owner As TableBrowser)
      Me.New(initialTable.FilePath, If(initialTable.DatabasePath Is Nothing, TableTypeEnum.File, TableTypeEnum.Database), TableBrowserMode.Browse, fileFilters, owner, False)
      CurrentDatabasePath = initialTable.DatabasePath
      If initialTable.FileName.IsNotEmpty AndAlso initialTable.FilePath IsNot Nothing Then
        Dim dir = Path.GetDirectoryName(Path.Combine(initialTable.FilePath.NetworkPath, initialTable.FileName))
        If Directory.Exists(dir) Then CurrentDirectory = New DirectoryInfo(dir)
      End If
    End Sub

    Public Sub New(initialDatabasePath As DatabasePath, tableType As TableTypeEnum, mode As TableBrowserMode, fileFilters As String, owner As TableBrowser)
      Me.New(CType(Nothing, FilePath), tableType, mode, fileFilters, owner, False)
      CurrentDatabasePath = initialDatabasePath
    End Sub

    Public Sub New(initialFilePath As FilePath, tableType As TableTypeEnum, mode As TableBrowserMode, fileFilters As String, owner As TableBrowser, importExport As Boolean)
      _owner = owner
      _mode = mode
      Me.TableType = tableType
      Me.ImportExport = importExport
      For Each entry In If(fileFilters.IsNotEmpty, fileFilters, TableFilter).Split("|"c)
        Dim parts = entry.Split("#"c)
        _filters(parts(0)) = If(parts.Length > 1, parts(1), "*.*")
      Next
      If initialFilePath IsNot Nothing Then
        CurrentFilePath = New FilePathVI(initialFilePath)
        If Directory.Exists(initialFilePath.NetworkPath) Then CurrentDirectory = New DirectoryInfo(initialFilePath.NetworkPath)
      End If
    End Sub
#End Region

#Region "Properties"
    Public Property ImportExport As Boolean
    Public Property ListMultipleSelect As Boolean
    Public Property ResolveView As Boolean
    Public Property NewFilepathGenerated As Boolean
    Public Property TableType As TableTypeEnum

    Public ReadOnly Property FileFilterList As List(Of String)
      Get
        Return _filters.Keys.ToList()
      End Get
    End Property

    Private _selectedFilefilter As String
    ''' <summary>
    ''' Label of the active filter; "Table" picks the MapInfo table filter (added if not given).
    ''' </summary>
    Public Property SelectedFilefilter As String
      Get
        Return _selectedFilefilter
      End Get
      Set(value As String)
        If value = "Table" Then
          Dim label = TableFilter.Split("#"c)(0)
          If Not _filters.ContainsKey(label) Then _filters(label) = TableFilter.Split("#"c)(1)
          value = label
        End If
        _selectedFilefilter = value
        RaisePropertyChanged("SelectedFilefilter")
        RaisePropertyChanged("FileFilterList")
        RefreshDirectoryData()
      End Set
    End Property

    Public ReadOnly Property DatabasePaths As List(Of DatabasePath)
      Get
        Using store = ApplicationInfo.GetInfo.ProjektManagementDataStore
          Return store.DatabasePath.OrderBy(Function(d) d.Name).ToList()
        End Using
      End Get
    End Property

    Public Property CurrentDatabasePath As DatabasePath
    Public Property CurrentFilePath As FilePathVI

    Private _currentDirectory As DirectoryInfo
    Public Property CurrentDirectory As DirectoryInfo
      Get
        Return _currentDirectory
      End Get
      Set(value As DirectoryInfo)
        _currentDirectory = value
        RaisePropertyChanged("CurrentDirectory")
        If value IsNot Nothing Then RefreshDirectoryData()
      End Set
    End Property

    ''' <summary>
    ''' The managed file path as the root of the directory tree.
    ''' </summary>
    Public ReadOnly Property Directories As List(Of DirectoryTreeViewItemModel)
      Get
        If CurrentFilePath Is Nothing OrElse Not Directory.Exists(CurrentFilePath.NetworkPath) Then Return New List(Of DirectoryTreeViewItemModel)
        Return New List(Of DirectoryTreeViewItemModel) From {New DirectoryTreeViewItemModel(New DirectoryInfo(CurrentFilePath.NetworkPath), Nothing)}
      End Get
    End Property

    Private _tableData As New List(Of TableItem)
    Public ReadOnly Property TableData As List(Of TableItem)
      Get
        Return _tableData
      End Get
    End Property

    Public Property Items As List(Of TableItem)
      Get
        Return _tableData
      End Get
      Set(value As List(Of TableItem))
        SetTableData(value)
      End Set
    End Property

    Public Property SelectedItems As New List(Of TableItem)

    Public Property SelectedItem As TableItem
      Get
        Return SelectedItems.FirstOrDefault()
      End Get
      Set(value As TableItem)
        SelectedItems = If(value Is Nothing, New List(Of TableItem), New List(Of TableItem) From {value})
        If value IsNot Nothing AndAlso value.FileName.IsNotEmpty Then SelectedFileName = Path.GetFileName(value.FileName)
        RaisePropertyChanged("SelectedItem")
      End Set
    End Property

    Private _selectedFileName As String
    Public Property SelectedFileName As String
      Get
        Return _selectedFileName
      End Get
      Set(value As String)
        _selectedFileName = value
        RaisePropertyChanged("SelectedFileName")
      End Set
    End Property

    Private _count As Integer
    Public Property Count As Integer
      Get
        Return _count
      End Get
      Set(value As Integer)
        _count = value
        RaisePropertyChanged("Count")
      End Set
    End Property
#End Region

    ''' <summary>
    ''' OK of the browser: closes it with True when a file name or a table is chosen.
    ''' </summary>
    Public ReadOnly Property OkCommand As System.Windows.Input.ICommand
      Get
        Return New CynoDor.SharedUI.Commands.ViewModelCommand(Of TableBrowserVM)(Me, Function() SelectedItems.Count > 0 OrElse SelectedFileName.IsNotEmpty, Sub() _owner.DialogResult = True)
      End Get
    End Property

#Region "Loading"
    ''' <summary>
    ''' The files of CurrentDirectory that match the active filter.
    ''' </summary>
    Public Sub RefreshDirectoryData()
      Dim list As New List(Of TableItem)
      If CurrentDirectory IsNot Nothing AndAlso CurrentDirectory.Exists Then
        Dim patterns = If(_selectedFilefilter IsNot Nothing AndAlso _filters.ContainsKey(_selectedFilefilter), _filters(_selectedFilefilter), _filters.Values.First()).Split(";"c)
        Dim filePath = If(CurrentFilePath Is Nothing, Nothing, CurrentFilePath.Source)
        For Each pattern In patterns
          For Each f In CurrentDirectory.GetFiles(pattern.Trim).OrderBy(Function(fi) fi.Name)
            list.Add(New TableItem With {.Name = Path.GetFileNameWithoutExtension(f.Name), .FileName = f.FullName, .FilePath = filePath})
          Next
        Next
      End If
      SetTableData(list)
    End Sub

    ''' <summary>
    ''' The tables of CurrentDatabasePath.
    ''' </summary>
    Public Sub RefreshTableData()
      Dim list As New List(Of TableItem)
      If CurrentDatabasePath IsNot Nothing Then
        For Each tbl In DatabaseInfo.GetTables(CurrentDatabasePath).OrderBy(Function(t) t.Name)
          list.Add(New TableItem With {.Name = tbl.Name, .Schema = tbl.Schema, .DatabasePath = CurrentDatabasePath})
        Next
      End If
      SetTableData(list)
    End Sub

    Private Sub SetTableData(list As List(Of TableItem))
      _tableData = list
      RaisePropertyChanged("TableData")
      RaisePropertyChanged("Items")
    End Sub

    ''' <summary>
    ''' Asks for a new managed file path (a directory outside the path management); True when added.
    ''' </summary>
    Public Function AddFilePath(dir As DirectoryInfo) As Boolean
      Dim newPath = New FilePathVI(FilePath.CreateFilePath(Guid.NewGuid, dir.Name, dir.FullName))
      Dim result As Boolean
      RaiseEvent OpenDialog(newPath, result)
      If result Then
        CurrentFilePath = newPath
        NewFilepathGenerated = True
      End If
      Return result
    End Function
#End Region

  End Class
End Namespace
