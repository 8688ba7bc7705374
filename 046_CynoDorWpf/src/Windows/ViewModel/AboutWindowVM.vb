' Builds the key/value rows that an about dialog shows for one assembly. The constructor assigns
' Assembly, and that setter at once appends a title row whose value joins the file version and the
' file's last write time. Callers then append more rows through the public Add methods in whatever
' order they want them shown. The derived strings are computed on first read and cached in private
' fields. This works because Assembly is private and only the constructor sets it.
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports CynoDor.Shared
Imports CynoDor.Wpf.Annotations
Imports CynoDor.Wpf.ViewModel

Namespace Windows.ViewModel
Public Class AboutWindowVM
Inherits ViewModelBase
	Public Sub New(assInfo As Assembly)
		Assembly = assInfo
	End Sub

	Private _assembly As Assembly
	Private Property Assembly As Assembly
		Get
			Return _assembly
		End Get
		Set(value As Assembly)
			_assembly = value
			' Each assignment appends another title row, because the setter and not the
			' constructor triggers it.
			RefreshAssemblyInfo
		End Set
	End Property
	
	Private _AssemblyFileName As String
	Private ReadOnly Property AssemblyFileName As String
		Get
			' Nothing marks "not yet read". The value is cached, so the location is read only
			' once.
			If _AssemblyFileName Is Nothing Then
				_AssemblyFileName = Assembly.Location
			End If
			Return _AssemblyFileName
		End Get
	End Property

	Private _AssemblyDate As String
	Private ReadOnly Property AssemblyDate As String
		Get
			If _AssemblyDate Is Nothing Then
				' The field is set to "" before the file check, so a missing file caches an empty
				' suffix and is not probed again.
				_AssemblyDate = ""
				If File.Exists(AssemblyFileName) Then
					' CStr formats the timestamp in the current culture, so Version becomes the
					' file version followed by " - " and that local date and time.
					_AssemblyDate = $" - {CStr(File.GetLastWriteTime(AssemblyFileName))}"
				End If
			End If
			Return _AssemblyDate
		End Get
	End Property

	Private _AssemblyVersion As String
	Private ReadOnly Property FileVersion As String
		Get
			If _AssemblyVersion Is Nothing Then
				_AssemblyVersion = Assembly.GetFileVersion()
			End If
			Return _AssemblyVersion
		End Get
	End Property

	Private _Version As String
	Private ReadOnly Property Version As String
		Get
			If _Version Is Nothing Then
				' The result depends on both cached parts. With no file on disk, it is just the
				' file version.
				_Version = $"{FileVersion}{AssemblyDate}"
			End If
			Return _Version
		End Get
	End Property
	
	Private _InfoData As List(Of InfoItem)
	Public Property InfoData As List(Of InfoItem)
		Get
			If _InfoData Is Nothing Then
				_InfoData = New List(Of InfoItem)
			End If
			Return _InfoData
		End Get
		Set(value As List(Of InfoItem))
			_InfoData = value
			' Replacing the list notifies bindings. Adding items to it does not, which is why
			' every Add method raises InfoData itself.
			RaisePropertyChanged("InfoData")
		End Set
	End Property

	Private Sub RefreshAssemblyInfo()
		' If the title or the version is empty, AddInfoItem skips this row and the dialog starts
		' with whatever is added next.
		AddInfoItem(Assembly.GetTitle, Version)
		RaisePropertyChanged("InfoData")
	End Sub

	Public Sub AddInfoItem(key As String, value As String)
		' A row with an empty or missing key or value is dropped silently, so callers can pass
		' optional values without checking them.
		If Not String.IsNullOrEmpty(key) AndAlso Not String.IsNullOrEmpty(value) Then
			InfoData.Add(New InfoItem With {.Key = key, .Value = value})
			RaisePropertyChanged("InfoData")
		End If
	End Sub

	Public Sub AddSeparator()
		' A separator is an InfoItem with no key and no value. It is added directly, because
		' AddInfoItem would reject it.
		InfoData.Add(New InfoItem)
		RaisePropertyChanged("InfoData")
	End Sub

	Public Sub AddDirectoryPath()
		AddInfoItem("Pfad", Assembly.GetDirectoryName)
	End Sub

	Private Sub AddCopyright()
		AddInfoItem("Copyright", Assembly.GetCopyright)
	End Sub

	Public Sub AddSystemAndSupportInfo()
		Dim OsInfo As New Tools.OsInfo
		AddInfoItem("Betriebssystem", OsInfo.OsFullName)
		AddInfoItem("Version", OsInfo.OsVersion)
		AddSeparator()
		AddInfoItem("Support-Telefon", "(+49) 0 30 / 55 50 01 00")
		AddInfoItem("E-Mail", "support@helpdesk.example")
		AddCopyright()
	End Sub

	Public Class InfoItem
		Public Property Key As String
		Public Property Value As String
	End Class
End Class
End Namespace
