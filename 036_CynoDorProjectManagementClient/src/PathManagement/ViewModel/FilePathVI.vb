Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace PathManagement.ViewModel
  ''' <summary>
  ''' Editable view item over a FilePath row of the path management. The values are copied from
  ''' Source; Save writes them back to the database and returns the stored row.
  ''' </summary>
  Public Class FilePathVI
    Inherits ViewModelBase

    Public Sub New(source As FilePath)
      Me.Source = source
    End Sub

    Private _source As FilePath
    Public Property Source As FilePath
      Get
        Return _source
      End Get
      Set(value As FilePath)
        _source = value
        FilePathId = value.FilePathID
        Name = value.Name
        NetworkPath = value.NetworkPath
        LocalPath = value.LocalPath
        WebPath = value.WebPath
        Description = value.Description
      End Set
    End Property

    Public Property FilePathId As Guid

    Public ReadOnly Property Id As Guid
      Get
        Return FilePathId
      End Get
    End Property

    Private _name As String
    Public Property Name As String
      Get
        Return _name
      End Get
      Set(value As String)
        _name = value
        RaisePropertyChanged("Name")
      End Set
    End Property

    Private _networkPath As String
    Public Property NetworkPath As String
      Get
        Return _networkPath
      End Get
      Set(value As String)
        _networkPath = value
        RaisePropertyChanged("NetworkPath")
      End Set
    End Property

    Public Property LocalPath As String
    Public Property WebPath As String
    Public Property Description As String

    ''' <summary>
    ''' Writes the values into the row with FilePathId (a new row if there is none) and returns it.
    ''' </summary>
    Public Function Save() As FilePath
      Using dataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
        Dim id = FilePathId
        Dim row = dataStore.FilePath.FirstOrDefault(Function(fp) fp.FilePathID = id)
        If row Is Nothing Then
          row = FilePath.CreateFilePath(id, Name, NetworkPath)
          dataStore.AddToFilePath(row)
        End If
        row.Name = Name
        row.NetworkPath = NetworkPath
        row.LocalPath = LocalPath
        row.WebPath = WebPath
        row.Description = Description
        dataStore.SaveChanges()
        Me._source = row
        Return row
      End Using
    End Function

  End Class
End Namespace
