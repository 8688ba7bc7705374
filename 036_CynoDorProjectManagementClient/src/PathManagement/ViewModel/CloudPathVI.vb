Imports System.Collections.ObjectModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel

Namespace PathManagement.ViewModel
  ''' <summary>
  ''' Editable view item over a CloudPath row (FTP path) of the path management. The values are
  ''' copied from Source; Save writes them back to the database and returns the stored row.
  ''' </summary>
  Public Class CloudPathVI
    Inherits ViewModelBase

    Public Sub New(source As CloudPath)
      Me.Source = source
    End Sub

    ''' <summary>
    ''' All cloud paths of the database, ordered by name.
    ''' </summary>
    Public Shared Function GetCloudPaths() As ObservableCollection(Of CloudPathVI)
      Using dataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
        Return New ObservableCollection(Of CloudPathVI)(dataStore.CloudPath.ToList().OrderBy(Function(cp) cp.Name).Select(Function(cp) New CloudPathVI(cp)))
      End Using
    End Function

    Private _source As CloudPath
    Public Property Source As CloudPath
      Get
        Return _source
      End Get
      Set(value As CloudPath)
        _source = value
        CloudPathId = value.CloudPathID
        Name = value.Name
        Url = value.Url
        Username = value.UserName
        Password = value.Password
        Description = value.Description
        UsePassive = value.Passive.GetValueOrDefault(True)
        TypeEnum = CType(value.Type.GetValueOrDefault(), CloudPathType)
      End Set
    End Property

    Public Property CloudPathId As Guid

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

    Private _url As String
    Public Property Url As String
      Get
        Return _url
      End Get
      Set(value As String)
        _url = value
        RaisePropertyChanged("Url")
        RaisePropertyChanged("UseSSL")
      End Set
    End Property

    Private _username As String
    Public Property Username As String
      Get
        Return _username
      End Get
      Set(value As String)
        _username = value
        RaisePropertyChanged("Username")
      End Set
    End Property

    ''' <summary>
    ''' The password as stored (encrypted).
    ''' </summary>
    Public Property Password As String

    ''' <summary>
    ''' The password in plain text; stored encrypted with the project's DBMS encryption.
    ''' </summary>
    Public Property PasswordDecrypt As String
      Get
        If String.IsNullOrEmpty(Password) Then Return Password
        Return CynoDor.Shared.Tools.Security.DecryptDbms(Password)
      End Get
      Set(value As String)
        Password = If(String.IsNullOrEmpty(value), value, CynoDor.Shared.Tools.Security.EncryptDbms(value))
        RaisePropertyChanged("PasswordDecrypt")
      End Set
    End Property

    Public Property Description As String

    Private _usePassive As Boolean = True
    Public Property UsePassive As Boolean
      Get
        Return _usePassive
      End Get
      Set(value As Boolean)
        _usePassive = value
        RaisePropertyChanged("UsePassive")
      End Set
    End Property

    ''' <summary>
    ''' The row has no column of its own for it: an ftps:// address is reached over SSL.
    ''' </summary>
    Public ReadOnly Property UseSSL As Boolean
      Get
        Return Url IsNot Nothing AndAlso Url.TrimStart().StartsWith("ftps", StringComparison.OrdinalIgnoreCase)
      End Get
    End Property

    Public Property TypeEnum As CloudPathType

    ''' <summary>
    ''' Writes the values into the row with CloudPathId (a new row if there is none) and returns it.
    ''' </summary>
    Public Function Save() As CloudPath
      Using dataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
        Dim id = CloudPathId
        Dim row = dataStore.CloudPath.FirstOrDefault(Function(cp) cp.CloudPathID = id)
        If row Is Nothing Then
          row = CloudPath.CreateCloudPath(id)
          dataStore.AddToCloudPath(row)
        End If
        row.Name = Name
        row.Url = Url
        row.UserName = Username
        row.Password = Password
        row.Description = Description
        row.Passive = UsePassive
        row.Type = CInt(TypeEnum)
        dataStore.SaveChanges()
        Me._source = row
        Return row
      End Using
    End Function

  End Class
End Namespace
