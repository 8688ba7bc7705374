Imports System.Collections.ObjectModel
Imports System.IO
Imports CynoDor.Project.ManagementData
Imports System.ComponentModel

Namespace ImExport.BL
  ''' <summary>
  ''' Which data files go into an export of a group: the files of the group's tables (GroupTabFiles,
  ''' a MapInfo table with the files of the same name beside it) or the files of the tables'
  ''' folders that match one of the filter entries (FilteredDataFolderFiles, e.g. "*.tab", "*.pdf").
  ''' The entries are kept as the group's metadata (ExportDataFileFilter, separated by "|").
  ''' </summary>
  Public Class ExportDataFileFilter
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private ReadOnly _group As Group

    Public Sub New(group As Group)
      _group = group
      Dim stored = If(group Is Nothing, Nothing, group.GetGroupMetaDataValue(GroupMetaDataKey.ExportDataFileFilter))
      Dim entries = If(String.IsNullOrEmpty(stored), {"*.*"}, stored.Split("|"c))
      FilterEntries = New ObservableCollection(Of ExportDataFileFilterEntry)(entries.Select(Function(e) New ExportDataFileFilterEntry(e)))
    End Sub

    Public Property FilterEntries As ObservableCollection(Of ExportDataFileFilterEntry)

    Public ReadOnly Property FilterDisplay As String
      Get
        Return String.Join("; ", FilterEntries.Select(Function(e) e.Entry))
      End Get
    End Property

    Public Sub RefreshFilterDisplay()
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FilterDisplay"))
    End Sub

    ''' <summary>
    ''' Stores the entries with the group.
    ''' </summary>
    Public Sub Save()
      _group.SetGroupMetaDataValue(GroupMetaDataKey.ExportDataFileFilter, String.Join("|", FilterEntries.Select(Function(e) e.Entry)))
    End Sub

    ''' <summary>
    ''' The group's table files with the files of the same name beside them (.dat, .map, .id, ...),
    ''' relative to their managed file path.
    ''' </summary>
    Public Function GroupTabFiles() As IEnumerable(Of DataFileInfo)
      Dim ret As New List(Of DataFileInfo)
      For Each tbl In TablesWithFiles()
        Dim fullName = Path.Combine(tbl.FilePath.NetworkPath, tbl.FileName)
        Dim dir = Path.GetDirectoryName(fullName)
        If Not Directory.Exists(dir) Then Continue For
        For Each fi In New DirectoryInfo(dir).GetFiles(Path.GetFileNameWithoutExtension(fullName) & ".*")
          ret.Add(New DataFileInfo(fi, RelativeTo(fi.FullName, tbl.FilePath.NetworkPath), False))
        Next
      Next
      Return ret
    End Function

    ''' <summary>
    ''' The files of the folders of the group's tables (with sub folders) that match an entry.
    ''' </summary>
    Public Function FilteredDataFolderFiles() As IEnumerable(Of DataFileInfo)
      Dim ret As New List(Of DataFileInfo)
      Dim done As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
      For Each tbl In TablesWithFiles()
        Dim dir = Path.GetDirectoryName(Path.Combine(tbl.FilePath.NetworkPath, tbl.FileName))
        If Not Directory.Exists(dir) Then Continue For
        For Each entry In FilterEntries.Where(Function(e) Not String.IsNullOrWhiteSpace(e.Entry))
          For Each fi In New DirectoryInfo(dir).GetFiles(entry.Entry.Trim, SearchOption.AllDirectories)
            If done.Add(fi.FullName) Then ret.Add(New DataFileInfo(fi, RelativeTo(fi.FullName, tbl.FilePath.NetworkPath), False))
          Next
        Next
      Next
      Return ret
    End Function

    Private Function TablesWithFiles() As IEnumerable(Of Table)
      If _group Is Nothing Then Return New List(Of Table)
      Return _group.Table.Where(Function(t) t.FilePath IsNot Nothing AndAlso Not String.IsNullOrEmpty(t.FileName)).ToList()
    End Function

    Private Shared Function RelativeTo(fullName As String, basePath As String) As String
      Dim root = basePath.TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
      Return If(fullName.StartsWith(root, StringComparison.OrdinalIgnoreCase), fullName.Substring(root.Length), Path.GetFileName(fullName))
    End Function

  End Class

  ''' <summary>
  ''' One file pattern of the data file filter.
  ''' </summary>
  Public Class ExportDataFileFilterEntry
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New(entry As String)
      Me.Entry = entry
    End Sub

    Private _entry As String
    Public Property Entry As String
      Get
        Return _entry
      End Get
      Set(value As String)
        _entry = value
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Entry"))
      End Set
    End Property

  End Class

  ''' <summary>
  ''' What exporter and importer share: the version of the export format written now (1.1 adds
  ''' the spatial flag, net type and index of the columns).
  ''' </summary>
  Public Class ExporterBase
    Public Shared ReadOnly Property GeoZipVersion As New Version(1, 1)
  End Class
End Namespace
