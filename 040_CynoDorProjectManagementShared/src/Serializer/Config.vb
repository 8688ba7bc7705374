' Holds settings serialized as XML under an "Ini" root: SQL server settings, named management
' configurations, a license server and an update stage. LoadFromFile deserializes a file and
' remembers its path, and Save, Refresh and DeleteConfigFile all work on that path. CurrentConfig
' picks and caches one management configuration and can create default SQL settings.
' SaveCurrentConfig copies the cached default configuration back into SqlServer and saves. One
' lazily created XmlSerializer is shared by all instances.
Imports System.IO
Imports System.Xml.Serialization
Imports CynoDor.[Shared].[Error]
Imports CynoDor.[Shared].Tools

Namespace Serializer

	<XmlRoot("Ini")>
	<[Serializable]>
	Public Class Config
		''' <summary>
		''' Backing delegate for HasSaved; Save invokes it directly after writing the file.
		''' </summary>
		Private HasSavedHandler As EventHandler
		''' <summary>
		''' Created on first use, with the nested types registered as extra known types.
		''' </summary>
		Private Shared ReadOnly _serializer As New Lazy(Of XmlSerializer)(Function() New XmlSerializer(GetType(Config), GetType(Config).GetNestedTypes()))

		Public Custom Event HasSaved As EventHandler
			AddHandler(ByVal value As EventHandler)
				HasSavedHandler = DirectCast([Delegate].Combine(HasSavedHandler, value), EventHandler)
			End AddHandler
			RemoveHandler(ByVal value As EventHandler)
				HasSavedHandler = DirectCast([Delegate].Remove(HasSavedHandler, value), EventHandler)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
			End RaiseEvent
		End Event

		<XmlIgnore>
		Private Property FileName As String

		<XmlElement("SQL-Server")>
		Public Property SqlServer As SqlServer

		<XmlElement("ManagementConfiguration")>
		Public Property ManagementConfigurations As List(Of ManagementConfiguration)

		<XmlElement("LicenseServer")>
		Public Property LicenseServer As ManagementConfiguration

		<XmlIgnore>
		Private _currentConfig As ManagementConfiguration

		''' <summary>
		''' Cached after the first non-Nothing result, so later calls return that object whatever
		''' the arguments. An empty name falls back to the application's management name. With no
		''' matching entry, one is built from SqlServer and not added to the list; if SqlServer is
		''' also missing, createNewSetting True writes default settings and saves first, while False
		''' returns Nothing and caches nothing.
		''' </summary>
		<XmlIgnore>
		Default Public ReadOnly Property CurrentConfig(ByVal managementName As String, ByVal createNewSetting As Boolean) As ManagementConfiguration
			Get
				If _currentConfig Is Nothing Then
					If ManagementConfigurations.IsNull Then
						ManagementConfigurations = New List(Of ManagementConfiguration)()
					End If
					If String.IsNullOrEmpty(managementName) Then managementName = ApplicationInfo.GetInfo.CynoDorManagementName

					Dim mc = ManagementConfigurations.FirstOrDefault(Function(mc1) mc1.Name = managementName)
					If mc.IsNull Then
						If SqlServer.IsNull Then
							If createNewSetting Then
								SqlServer = GetDefaultConfig()
								Save()
							Else
								Return Nothing
							End If
						End If
						mc = ManagementConfiguration.FromSqlServer(SqlServer, managementName)
					End If
					_currentConfig = mc
				End If

				Return _currentConfig

			End Get

		End Property

		<XmlIgnore()>
		Public ReadOnly Property ConfigurationNameList As List(Of String)
			Get
				' ManagementConfigurations must not be Nothing here; e.g. names {"B","A"} give
				' ["[Default]","A","B"].
				Dim configList = (From mc In ManagementConfigurations
								  Order By mc.Name
								  Select mc.Name
								  ).ToList()

				configList.Insert(0, "[Default]")

				Return configList

			End Get

		End Property

		<XmlElement("UpdateStage")>
		Public Property UpdateStage As String

		Private Function GetDefaultConfig() As SqlServer
			Dim sqlConfig = New SqlServer()
			' With server name GIS01 this gives "GIS01\CynoDor".
			sqlConfig.Server = $"{ApplicationInfo.GetInfo.CynoDorServerName}\{"CynoDor"}"
			sqlConfig.Database = "CynoDor_Management"
			' Uses SQL authentication instead of integrated security, with a 15-second connect
			' timeout.
			sqlConfig.IntegratedSecurity = False
			sqlConfig.SqlUserName = "sa"
			sqlConfig.SqlUserPassword = "<sql-password>"
			sqlConfig.ConnectTimeout = 15

			Return sqlConfig

		End Function

		''' <summary>
		''' Returns Nothing when the list is missing or no name matches, with no fallback and no
		''' caching, unlike CurrentConfig.
		''' </summary>
		Public Function GetConfiguration(ByVal configName As String) As ManagementConfiguration
			If ManagementConfigurations.IsNull Then
				Return Nothing
			End If

			Return ManagementConfigurations.FirstOrDefault(Function(mc) mc.Name = configName)
		End Function

		Public Shared Function LoadFromFile(ByVal fileName As String) As Config
			Dim config As Config = Nothing

			' A missing, empty or unreadable file gives an empty configuration. FileName is still
			' set, so Save creates the file at that path.
			If File.Exists(fileName) Then
				config = Config.Deserialize(File.ReadAllText(fileName))
			End If
			If config Is Nothing Then
				config = New Config() With {.ManagementConfigurations = New List(Of ManagementConfiguration)}
			End If

			config.FileName = fileName
			Return config

		End Function

		''' <summary>
		''' Only these three properties are reloaded; UpdateStage and the cached current
		''' configuration keep their values.
		''' </summary>
		Public Sub Refresh()
			Dim temp As Config = LoadFromFile(FileName)
			Me.SqlServer = temp.SqlServer
			Me.ManagementConfigurations = temp.ManagementConfigurations
			Me.LicenseServer = temp.LicenseServer

		End Sub

		Public Sub Save()
			' Without a file name nothing is written and the user gets an info message. HasSaved
			' fires only after a write; a failed serialization leaves the file as it was.
			If FileName.IsNotEmpty Then
				Dim xml = Serialize()
				If xml IsNot Nothing Then
					File.WriteAllText(FileName, xml)
					HasSavedHandler?.Invoke(Me, New EventArgs())
				End If
			Else
				ApplicationInfo.GetInfo.Message.Show(New InfoException("kein Dateiname angegeben"))
			End If

		End Sub

		Public Sub DeleteConfigFile()
			' Removes the file behind FileName; the settings stay in memory and a later Save
			' writes them again.
			InOut.TryDeleteFile(FileName)
		End Sub

		Public Sub SaveCurrentConfig()

			' CurrentConfig must have been read before this call; ConnectTimeout is not copied.
			If _currentConfig.Name = "[Default]" Then
				' Die default-Einstellungen müssen in der SqlServer-Instanz abgelegt werden
				With Me.SqlServer
					.Database = _currentConfig.Database
					.IntegratedSecurity = _currentConfig.IntegratedSecurity
					.Server = _currentConfig.Server
					.SqlUserName = _currentConfig.SqlUserName
					.SqlUserPassword = _currentConfig.SqlUserPassword
				End With
			End If

			Me.Save()

		End Sub

		''' <summary>
		''' Errors are logged and give Nothing, which Save treats as nothing to write.
		''' </summary>
		Private Function Serialize() As String

			Using writer As New StringWriter
				Try
					Dim serializer As XmlSerializer = _serializer.Value
					serializer.Serialize(writer, Me)
					Return writer.ToString
				Catch ex As Exception
					ApplicationInfo.GetInfo.Protocol.Write(ex)
				End Try
			End Using

			Return Nothing
		End Function

		''' <summary>
		''' Empty input and parse errors both give Nothing, which LoadFromFile replaces with an
		''' empty Config.
		''' </summary>
		Private Shared Function Deserialize(ByVal xmlstring As String) As Config
			Dim config As Config = Nothing

			If Not String.IsNullOrEmpty(xmlstring) Then
				Using reader As New StringReader(PrepareXmlString(xmlstring))
					Using myXmlReader As New System.Xml.XmlTextReader(reader)
						' A document with a DOCTYPE declaration is rejected; the resulting error
						' is logged and gives Nothing.
						myXmlReader.DtdProcessing = System.Xml.DtdProcessing.Prohibit
						Try
							Dim serializer As XmlSerializer = _serializer.Value
							config = DirectCast(serializer.Deserialize(myXmlReader), Config)
						Catch ex As Exception
							ApplicationInfo.GetInfo.Protocol.Write(ex)
						End Try
					End Using
				End Using
			End If

			Return config
		End Function

		Private Shared Function PrepareXmlString(ByVal xmlstring As String) As String
			' Capitalized booleans are lowered to the form XmlSerializer reads, e.g.
			' <IntegratedSecurity>True</IntegratedSecurity> becomes true.
			Return xmlstring.Replace("True", "true").Replace("False", "false")
		End Function

	End Class
End Namespace
