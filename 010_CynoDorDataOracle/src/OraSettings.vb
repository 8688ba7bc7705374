Imports System.Runtime.InteropServices
Imports CynoDor.Contracts.Data

''' <summary>
''' Verbindungseinstellungen für Oracle (nach der C#-Fassung in 029). Jede Instanz beginnt mit
''' unicode True, direct False und leerer sid in den AdditionalParameters.
''' </summary>
<ComVisible(False)>
Public Class OraSettings
	Implements IDbSettings

	Private ReadOnly _server As String
	Private ReadOnly _dataSource As String
	Private ReadOnly _userName As String
	Private ReadOnly _password As String
	Private ReadOnly _integratedSecurity As Boolean
	Private ReadOnly _additionalParameters As List(Of IDbSettings.DbParameter)

#Region "Konstruktoren"

	Private Sub New()
		_additionalParameters = New List(Of IDbSettings.DbParameter) From {
			New IDbSettings.DbParameter("unicode", True.ToString()),
			New IDbSettings.DbParameter("direct", False.ToString()),
			New IDbSettings.DbParameter("sid", "")}
	End Sub

	''' <summary>
	''' Nur mit Datenquelle: integrierte Sicherheit, die Datenquelle ist der Server.
	''' </summary>
	Public Sub New(dataSource As String)
		Me.New()
		_dataSource = dataSource
		_server = dataSource
		_integratedSecurity = True
	End Sub

	''' <summary>
	''' Ein leerer Benutzer oder "/" wählt die Betriebssystem-Anmeldung. Bei "host/service.domain"
	''' wird die SID "service".
	''' </summary>
	Public Sub New(server As String, user As String, password As String)
		Me.New()
		_server = server
		_integratedSecurity = user.IsEmpty OrElse user = "/"
		_userName = user
		_password = password
		If server.Contains("/") Then
			Sid = server.Split("/"c)(1).Split("."c)(0)
		Else
			Sid = ""
		End If
	End Sub

	Public Sub New(dataSource As String, user As String, password As String, direct As Boolean)
		Me.New(dataSource, user, password)
		Me.Direct = direct
	End Sub

	Public Sub New(dataSource As String, user As String, password As String, direct As Boolean, schema As String)
		Me.New(dataSource, user, password, direct)
		Me.Schema = schema
	End Sub

#End Region

#Region "Properties"

	Public ReadOnly Property Server As String Implements IDbSettings.Server
		Get
			Return _server
		End Get
	End Property

	Public ReadOnly Property Database As String Implements IDbSettings.Database
		Get
			Return If(_dataSource, "")
		End Get
	End Property

	Public ReadOnly Property UserName As String Implements IDbSettings.UserName
		Get
			Return _userName
		End Get
	End Property

	Public ReadOnly Property Password As String Implements IDbSettings.Password
		Get
			Return _password
		End Get
	End Property

	Public ReadOnly Property IntegratedSecurity As Boolean Implements IDbSettings.IntegratedSecurity
		Get
			Return _integratedSecurity
		End Get
	End Property

	Public ReadOnly Property AdditionalParameters As List(Of IDbSettings.DbParameter) Implements IDbSettings.AdditionalParameters
		Get
			Return _additionalParameters
		End Get
	End Property

	Public ReadOnly Property AutoId As Integer Implements IDbSettings.AutoId
		Get
			Return GetHashCode()
		End Get
	End Property

	Public Property Sid As String
		Get
			Return Me.GetParameter("sid")
		End Get
		Private Set(value As String)
			Me.SetParameter("sid", value)
		End Set
	End Property

	Public Property Schema As String
		Get
			Return Me.GetParameter("schema")
		End Get
		Private Set(value As String)
			Me.SetParameter("schema", value)
		End Set
	End Property

	Public Property Unicode As Boolean
		Get
			Return Me.GetParameter("unicode").ConvertTo(True)
		End Get
		Set(value As Boolean)
			Me.SetParameter("unicode", value.ToString())
		End Set
	End Property

	Public Property Direct As Boolean
		Get
			Return Me.GetParameter("direct").ConvertTo(True)
		End Get
		Private Set(value As Boolean)
			Me.SetParameter("direct", value.ToString())
		End Set
	End Property

	Public Property ConnectionTimeout As Integer
		Get
			Return Me.GetParameter("connectiontimeout").ConvertTo(15)
		End Get
		Set(value As Integer)
			Me.SetParameter("connectiontimeout", value.ToString())
		End Set
	End Property

	''' <summary>
	''' Jeder Aufruf liefert eine neue, ungeöffnete Verbindung; der Aufrufer besitzt sie.
	''' </summary>
	Public ReadOnly Property OracleConnectionDirect As Devart.Data.Oracle.OracleConnection
		Get
			Return New Devart.Data.Oracle.OracleConnection(GetConnString())
		End Get
	End Property

#End Region

#Region "Methoden"

	''' <summary>
	''' Direct verbindet zum Host vor "/" und gibt die SID getrennt an ("host/orcl" gibt Server
	''' "host" und SID "orcl"); sonst geht der Server-Text unverändert durch.
	''' </summary>
	Private Function GetConnString() As String
		Dim builder As New Devart.Data.Oracle.OracleConnectionStringBuilder()
		If IntegratedSecurity Then
			builder.UserId = "/"
		Else
			builder.UserId = UserName
			builder.Password = Password
		End If

		If Direct Then
			builder.Direct = True
			builder.Server = Server.Split("/"c)(0)
			builder.Sid = Sid
		Else
			builder.Server = Server
		End If

		builder.ConnectionTimeout = ConnectionTimeout
		Return builder.ConnectionString
	End Function

	Public Overrides Function GetHashCode() As Integer
		Dim hash As HashCodeNoOverflow
		hash.Int32 = 17
		hash.Int64 = hash.Int32 * 23L + If(Server, "").GetHashCode
		hash.Int64 = hash.Int32 * 23L + If(Schema, "").GetHashCode
		hash.Int64 = hash.Int32 * 23L + If(UserName, "").GetHashCode
		hash.Int64 = hash.Int32 * 23L + If(Password, "").GetHashCode
		hash.Int64 = hash.Int32 * 23L + Direct.GetHashCode
		Return Math.Abs(hash.Int32)
	End Function

	<StructLayout(LayoutKind.Explicit)>
	Private Structure HashCodeNoOverflow
		<FieldOffset(0)> Public Int64 As Long
		<FieldOffset(0)> Public Int32 As Integer
	End Structure

#End Region

End Class
