' View model for the about dialog that exposes InfoData, a list of key/value rows for binding.
' Setting the assembly, as the constructor does, appends a row pairing the assembly title with its
' version text; the public Add methods append further rows in the order they are called.
' Assembly-derived strings are computed on first read and then cached in their backing fields.
' Every addition raises PropertyChanged for InfoData.
Imports System.Reflection

Namespace Windows.ViewModel
Public Class AboutWindowVM
  Inherits CynoDor.SharedUI.ViewModel.ViewModelBase

  ''' <summary>
  ''' One row of the dialog; an instance with both values left as Nothing serves as a separator row.
  ''' </summary>
  Public Class InfoItem
    Public Property Key As String
    Public Property Value As String
  End Class


  Sub New(assInfo As Assembly)
    Assembly = assInfo
  End Sub

  Dim _assembly As Assembly
  Private Property Assembly As Assembly
    Get
      Return _assembly
    End Get
    Set(value As Assembly)
      _assembly = value
      ' Each assignment appends one more title and version row.
      RefreshAssemblyInfo()
    End Set
  End Property

  Private _AssemblyFileName As String
  Private ReadOnly Property AssemblyFileName As String
    Get
      If ObjectExtensions.IsNull(_AssemblyFileName) Then _AssemblyFileName = Assembly.Location
      Return _AssemblyFileName
    End Get
  End Property


  Private _AssemblyDate As String

  Private ReadOnly Property AssemblyDate As String
    Get
      If ObjectExtensions.IsNull(_AssemblyDate) Then
        _AssemblyDate = ""

        If IO.File.Exists(AssemblyFileName) Then
          ' Adds a " - " suffix with the file's last-write time. When the file is missing, the
          ' cached value stays an empty string and is never rebuilt.
          _AssemblyDate = String.Format(" - {0}", CType(IO.File.GetLastWriteTime(AssemblyFileName), String))
        End If
      End If

      Return _AssemblyDate
    End Get
  End Property


  Private _AssemblyVersion As String
  Private ReadOnly Property FileVersion As String
    Get
      If ObjectExtensions.IsNull(_AssemblyVersion) Then _AssemblyVersion = Assembly.GetFileVersion()
      Return _AssemblyVersion
    End Get
  End Property

  Private _Version As String
  Private ReadOnly Property Version As String
    Get
      If ObjectExtensions.IsNull(_Version) Then _Version = String.Format("{0}{1}", FileVersion, AssemblyDate)
      Return _Version
    End Get
  End Property

  Private _InfoData As List(Of InfoItem)
  Public Property InfoData As List(Of InfoItem)
    Get

      If _InfoData Is Nothing Then _InfoData = New List(Of InfoItem)
      Return _InfoData
    End Get
    Set(value As List(Of InfoItem))
      _InfoData = value
      RaisePropertyChanged("InfoData")
    End Set
  End Property


  Private Sub RefreshAssemblyInfo()
    AddInfoItem(Assembly.GetTitle(), Version)
    RaisePropertyChanged("InfoData")
  End Sub


  Public Sub AddInfoItem(key As String, value As String)
    ' Rows whose key or value is Nothing or empty are dropped silently, so a lookup that returns
    ' nothing adds no row.
    If ((String.IsNullOrEmpty(key)) OrElse (String.IsNullOrEmpty(value))) Then Exit Sub
    InfoData.Add(New InfoItem With {.Key = key, .Value = value})
    ' InfoData is a plain List, which reports no changes by itself, so the notification is raised
    ' after each insert.
    RaisePropertyChanged("InfoData")

  End Sub

  Public Sub AddSeparator()
    ' Adds a row with no key or value, bypassing AddInfoItem's emptiness check so that the blank
    ' row is kept.
    InfoData.Add(New InfoItem)
    RaisePropertyChanged("InfoData")
  End Sub

  Public Sub AddDirectoryPath()
    AddInfoItem("Pfad", Assembly.GetDirectoryName())
  End Sub

  Private Sub AddCopyright()
    AddInfoItem("Copyright", Assembly.GetCopyright())
  End Sub

  Public Sub AddSystemAndSupportInfo()
    Dim osInfo = New Global.CynoDor.[Shared].Tools.OsInfo
    AddInfoItem("Betriebssystem", osInfo.OsFullName)
    AddInfoItem("Version", osInfo.OsVersion)
    AddSeparator()
    AddInfoItem("Support-Telefon", "(+49) 0 00 / 00 00 00 00")
    AddInfoItem("E-Mail", "support@vendor.example")
    AddCopyright()
  End Sub

End Class
End Namespace
