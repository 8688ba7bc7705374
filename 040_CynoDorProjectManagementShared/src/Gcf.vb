' Reads a program configuration file into a DataSet and exposes its contents as typed values and
' lists. The file extension picks the loader: .gcx files are read as XML against a schema embedded
' in the assembly, while .gcf and .cfg files are read through AccDatabase. Everything is lazy:
' nothing is loaded until a property or method first touches DataSet, and the result is cached for
' the life of the instance. Application settings come from the first row of the Application table,
' and the other tables are turned into Macro, TableMetaData and dialog, control and link wrappers.
Imports System.IO
Imports CynoDor.Data
Imports CynoDor.Data.Access
Imports CynoDor.Data.SqlServer
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.ManagementData.Config
Imports System.Reflection
Imports CynoDor.Extensions

Public Class Gcf

#Region "Const"
	Private Const ExtCfg As String = ".cfg"
	Private Const ExtGcf As String = ".gcf"
	Private Const ExtGcx As String = ".gcx"
#End Region

#Region "Member"
	Private _applicationName As String
	Private _applicationVersion As Double
	Private _applicationPlugin As String
#End Region

#Region "Properties"

	Public ReadOnly Property ApplicationName As String
		Get
			' The name is cached only once it is non-empty, so an empty stored name is read again
			' on every call.
			If _applicationName.IsNullOrEmpty Then _applicationName = ApplicationDt.Rows(0).GetTrimmedRecValueS("Name")
			Return _applicationName
		End Get
	End Property

	Public ReadOnly Property ApplicationVersion As Double
		Get
			' A stored version of 0 is never cached, so the row is read again on each call.
			If _applicationVersion = 0 Then _applicationVersion = ApplicationDt.Rows(0).GetRecValueDbl("Version")
			Return _applicationVersion
		End Get
	End Property

	Public ReadOnly Property ApplicationPlugin As String
		Get
			' Unlike ApplicationName, an empty string is cached here, because the check is only
			' for null.
			If _applicationPlugin.IsNull Then _applicationPlugin = ApplicationDt.Rows(0).GetTrimmedRecValueS("Plugin")
			Return _applicationPlugin
		End Get
	End Property

	''' <summary>
	''' Not cached; each call reads the Application row again.
	''' </summary>
	Public ReadOnly Property CopyNewObject As Boolean
		Get
			Return ApplicationDt.Rows(0).GetRecValueB("CopyNewObject")
		End Get
	End Property

	Public ReadOnly Property UseObjektgestaltung As Boolean
		Get
			Return ApplicationDt.Rows(0).GetRecValueB("Objektgestaltung")
		End Get
	End Property

	Public ReadOnly Property FileName As String

	''' <summary>
	''' Unknown is returned for any other extension, and then neither loader branch in DataSet runs.
	''' </summary>
	Private ReadOnly Property GcfType As ConfigType
		Get
			If FileName.EndsWithIC(ExtGcx) Then Return ConfigType.Gcx
			If FileName.EndsWithIC(ExtGcf) Then Return ConfigType.Gcf
			If FileName.EndsWithIC(ExtCfg) Then Return ConfigType.Cfg
			Return ConfigType.Unknown
		End Get
	End Property

	Public ReadOnly Property IsDeveloperConfig As Boolean
		Get
			' The .cfg extension is deliberately not counted as a developer config, even though
			' DataSet can load it.
			Return IO.Path.GetExtension(FileName).IsIn(ExtGcx, ExtGcf)
		End Get
	End Property

	Private _dataSet As DataSet
	Private ReadOnly Property DataSet As DataSet
		Get
			' The DataSet is built once per instance; later changes to the file are not seen.
			If _dataSet Is Nothing Then
				Select Case GcfType
					Case ConfigType.Gcx
						_dataSet = New DataSet()
						' The schema is read before the data so that the XML columns get their
						' declared types instead of being inferred as strings.
						Using schemaStream = Assembly.GetExecutingAssembly().GetManifestResourceStream("CynoDor.Project.Management.Shared.gcx.xsd")
							_dataSet.ReadXmlSchema(schemaStream)
						End Using
						_dataSet.ReadXml(FileName)

					Case ConfigType.Gcf, ConfigType.Cfg
						Dim settings As AccSettings = New AccSettings(FileName)
						Dim db As AccDatabase = New AccDatabase(settings)
						_dataSet = db.GetDataSet()
				End Select
				' Makes string comparisons, sorting and filtering inside the tables
				' case-insensitive.
				_dataSet.CaseSensitive = False
				_dataSet.SetNumericDefaultValues()
			End If
			Return _dataSet
		End Get
	End Property

	Private _macros As List(Of Macro)
	Public ReadOnly Property Macros As List(Of Macro)
		Get
			If _macros Is Nothing Then RefreshMacros()
			Return _macros
		End Get
	End Property

	Private _tableMetaDatas As List(Of TableMetaData)
	Public ReadOnly Property TableMetaDatas As List(Of TableMetaData)
		Get
			If _tableMetaDatas Is Nothing Then RefreshTableMetaDatas()
			Return _tableMetaDatas
		End Get
	End Property

	Private _pathBL As PathBL
	Private ReadOnly Property PathBL As PathBL
		Get
			If _pathBL Is Nothing Then _pathBL = New PathBL(ApplicationInfo.GetInfo.ProjektManagementDataStore)
			Return _pathBL
		End Get
	End Property
#End Region

#Region "constructor"
	Public Sub New(ByVal fileName As String)
		Me.FileName = fileName
	End Sub
#End Region

#Region "Methods"
	''' <summary>
	''' A table missing from the file gives Nothing here, which the Refresh and Get methods check
	''' for before reading rows.
	''' </summary>
	Private ReadOnly Property ApplicationDt As DataTable
		Get
			Return DataSet.Tables("Application")
		End Get
	End Property

	Private ReadOnly Property DeveloperMacroDt As DataTable
		Get
			Return DataSet.Tables("DeveloperMakro")
		End Get
	End Property

	Private ReadOnly Property MetaRelationenDt As DataTable
		Get
			Return DataSet.Tables("MetaRelationen")
		End Get
	End Property

	Private ReadOnly Property DialogDt As DataTable
		Get
			Return DataSet.Tables("Dialog")
		End Get
	End Property

	Private ReadOnly Property ControlDt As DataTable
		Get
			Return DataSet.Tables("Control")
		End Get
	End Property

	Private ReadOnly Property LinkDt As DataTable
		Get
			Return DataSet.Tables("Link")
		End Get
	End Property

	''' <summary>
	''' Rebuilds the list from scratch. If DeveloperMakro is missing it returns early, so no
	''' AutoStart macro is added either.
	''' </summary>
	Private Sub RefreshMacros()
		_macros = New List(Of Macro)
		If DeveloperMacroDt.IsNull Then Return
		For Each row As DataRow In DeveloperMacroDt?.Rows
			Dim name = row.GetTrimmedRecValueS("MakroName")
			Dim menu = row.GetTrimmedRecValueS("MakroMenu")
			Dim text = row.GetTrimmedRecValueS("MakroText")
			Dim sort = row.GetRecValueI("Sortierung")
			Dim pad = row.GetTrimmedRecValueS("Buttonpad")
			Dim icon = row.GetTrimmedRecValueS("Icon")

			Dim newMacro = Macro.CreateMacro(Guid.Empty, name)
			newMacro.Text = text
			newMacro.Type = 1
			' Expects the form "file: <Key> \name" split on single spaces. For example, "file:
			' <Scripts> \run.vbs" gives key "Scripts" and file "run.vbs". The file path is
			' resolved through PathBL, and Text is left holding only the file name.
			If text.ToLower.StartsWith("file:") Then
				Dim elts = text.Split(" "c)
				Dim key = elts(1).Trim.Replace("<", "").Replace(">", "")
				Dim macroFile = elts(2).Trim
				If macroFile.StartsWithIC("\") Then
					macroFile = macroFile.Remove(0, 1)
				End If
				newMacro.FilePath = Me.PathBL.GetFilePath(key)
				newMacro.Text = macroFile
			End If

			' Menu and Sort are set only when the row has a value; otherwise Macro's defaults
			' stay. Icon is taken only when a button pad is given.
			If Not String.IsNullOrEmpty(menu) Then newMacro.Menu = menu
			If Not String.IsNullOrEmpty(pad) Then
				newMacro.ButtonPad = pad
				newMacro.Icon = icon
			End If

			If sort > 0 Then newMacro.Sort = sort
			_macros.Add(newMacro)
		Next

		' The start macro from the Application row is appended last under the fixed name
		' "AutoStart".
		Dim startMacro = ApplicationDt.Rows(0).GetTrimmedRecValueS("StartMakro")
		If Not String.IsNullOrEmpty(startMacro) Then
			Dim autoStartMacro = Macro.CreateMacro(Guid.Empty, "AutoStart")
			autoStartMacro.Text = startMacro
			autoStartMacro.Type = 1
			_macros.Add(autoStartMacro)
		End If
	End Sub

	''' <summary>
	''' Rows whose key is "hide" are skipped. Each remaining row gets a fresh GUID and its own new
	''' Table object, so entries for the same table name do not share a Table.
	''' </summary>
	Private Sub RefreshTableMetaDatas()
		_tableMetaDatas = New List(Of TableMetaData)
		If MetaRelationenDt.IsNull Then Return
		For Each row As DataRow In MetaRelationenDt?.Rows
			Dim key = row.GetTrimmedRecValueS("Key")
			If key.IsEqual("hide", True) Then Continue For
			Dim tabName = row.GetTrimmedRecValueS("Table")
			Dim value = row.GetTrimmedRecValueS("Value")
			Dim metadata = TableMetaData.CreateTableMetaData(Guid.NewGuid(), key, value)
			metadata.Table = Table.CreateTable(Guid.NewGuid(), tabName, 0)
			_tableMetaDatas.Add(metadata)
		Next
	End Sub

	Public Function GetDialogTables() As List(Of String)
		' Sorting by Id keeps the table order stable no matter how the rows were stored.
		Return (From d In GetDialogs() Order By d.Id Select d.Tabelle).ToList()
	End Function

	Public Function GetDialogMainTables() As List(Of String)
		Return (From d In GetDialogs() Where d.HauptDialog Order By d.Id Select d.Tabelle).ToList()
	End Function

	''' <summary>
	''' New wrapper objects are built on every call; callers that need the list repeatedly should
	''' keep it.
	''' </summary>
	Public Function GetDialogs() As List(Of GcfDialogInfo)
		Dim items = New List(Of GcfDialogInfo)
		If DialogDt.IsNull Then Return items
		For Each row As DataRow In DialogDt.Rows
			items.Add(New GcfDialogInfo(row))
		Next
		Return items
	End Function

	Public Function GetControls() As List(Of GcfControlInfo)
		Dim items = New List(Of GcfControlInfo)
		If ControlDt.IsNull Then Return items
		For Each row As DataRow In ControlDt.Rows
			items.Add(New GcfControlInfo(row))
		Next
		Return items
	End Function

	Public Function GetLinks() As List(Of GcfLinkInfo)
		Dim items = New List(Of GcfLinkInfo)
		If LinkDt.IsNull Then Return items
		For Each row As DataRow In LinkDt.Rows
			items.Add(New GcfLinkInfo(row))
		Next
		Return items
	End Function

	''' <summary>
	''' Returns the table of the first dialog with this Id, or an empty string when none matches.
	''' </summary>
	Public Function GetTableName(dialogId As Integer) As String
		Dim count = Me.GetDialogs().Where(Function(d) d.Id = dialogId).Count()
		If count > 0 Then
			Return GetDialogs().Where(Function(d) d.Id = dialogId).Select(Function(d) d.Tabelle).First
		End If
		Return String.Empty
	End Function

	Public Function GetLink(id As Integer) As GcfLinkInfo
		Return GetLinks().FirstOrDefault(Function(l) l.Id = id)
	End Function

	''' <summary>
	''' The filter is lazy and runs again over a fresh GetLinks result each time it is enumerated.
	''' </summary>
	Public Function GetLinks(tab2 As String) As IEnumerable(Of GcfLinkInfo)
		Return GetLinks().Where(Function(l) l.Tab2.IsEqual(tab2, True))
	End Function

	''' <summary>
	''' Returns the opposite end of the link. For example, Tab1 "Kunde" and Tab2 "Auftrag" with
	''' "Auftrag" give "Kunde". If both ends match, Tab2 is returned; if neither matches, the result
	''' is an empty string.
	''' </summary>
	Public Function GetLinkedTableName(tableName As String, info As GcfLinkInfo) As String
		If info.Tab1.IsEqual(tableName, True) Then Return info.Tab2
		If info.Tab2.IsEqual(tableName, True) Then Return info.Tab1
		Return String.Empty
	End Function
	''' <summary>
	''' Uses the same extension rule as IsDeveloperConfig but needs no instance, so a path can be
	''' checked before constructing a Gcf.
	''' </summary>
	Public Shared Function FileIsConfigFile(fileName As String) As Boolean
		Return IO.Path.GetExtension(fileName).IsIn(ExtGcx, ExtGcf)
	End Function
#End Region

#Region "nested types"
	Private Enum ConfigType
		Unknown
		Gcx
		Gcf
		Cfg
	End Enum
#End Region
End Class
