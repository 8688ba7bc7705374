' Business-logic wrapper around the project-management data store that describes the connection,
' reads metadata configuration, and reads and writes key/value settings. It also builds a web
' proxy from those settings and resolves a user's state within a group. Every settings read,
' including each one in GetProxy, goes through GetCynoDorMetaData(String). Writes change only the
' context and are saved only when autoSave is set. Metadata configuration is read from
' ApplicationInfo.GetInfo.ProjektManagementDataStore rather than from this instance's DataStore,
' and group resolution may open its own instance from ApplicationInfo and dispose it.
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Net
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Project.ManagementData

Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable

    Private _disposedValue As Boolean = False

    Public Sub New(pm As CynoDor_ProjektManagementDataStore)
        DataStore = pm
    End Sub


#Region "Eigenschaften"
    Public Property DataStore As CynoDor_ProjektManagementDataStore

    Private _connenctionInfoString As String
    ''' <summary>
    ''' Infrmationsstrin mit allen Verbindungsdetails zur Datenbank
    ''' </summary>
    ''' <value>
    ''' <list type="table">
    '''     <listheader>
    '''         <term>Typ</term>
    '''         <description>Info</description>
    '''     </listheader>
    '''     <item>
    '''         <term>MSSQL</term>
    '''         <description>DB-Server | DB-Name</description>
    '''     </item>
    '''     <item>
    '''         <term>Postgres</term>
    '''         <description>DB-Server</description>
    '''     </item>
    ''' </list>
    ''' </value>
    ''' <returns>Sting mit Informationen</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ConnectionInfoString As String
        Get
            ' The string is built on first access and cached, so later changes to the connection
            ' are not reflected.
            If _connenctionInfoString Is Nothing Then
                ' An entity connection yields the data source plus the underlying store's database
                ' name, for example "srv01 | pmdb". Any other connection yields only its data
                ' source.
                If TypeOf DataStore.Connection Is Core.EntityClient.EntityConnection Then
                    Dim ecb As Core.EntityClient.EntityConnection
                    ecb = DataStore.Connection
                    _connenctionInfoString = $"{ecb.DataSource} | {ecb.StoreConnection.Database}"
                Else
                    _connenctionInfoString = DataStore.Connection.DataSource
                End If
            End If
            Return _connenctionInfoString
        End Get
    End Property
#End Region

#Region "Papierkorb"
    Private _recycleBin As RecycleBinBL
    Private ReadOnly Property RecycleBin As RecycleBinBL
        Get
            ' Created lazily on first use and bound to this instance's DataStore.
            If _recycleBin Is Nothing Then
                _recycleBin = New RecycleBinBL(DataStore)
            End If
            Return _recycleBin
        End Get
    End Property
#End Region


#Region "MetaData"
    ''' <summary>
    ''' Zurückgeben des MetaData Key-Configs
    ''' </summary>
    ''' <typeparam name="TKey"></typeparam>
    ''' <param name="metatyp">Welcher MetaDatenTyp</param>
    ''' <param name="key">Welche Kennung</param>
    ''' <returns>MetaDataKeyConfig</returns>
    ''' <remarks></remarks>
    Public Function GetMetaDataKeyConfig(Of TKey)(metatyp As MetaDataTable, key As TKey) As MetaDataConfig
        ' Both the enum name and the key are compared case-insensitively by lowering each side.
        ' Hidden entries are skipped, and Nothing is returned when no visible entry matches.
        Dim ts = metatyp.ToString
        Dim tk = key.ToString
        With ApplicationInfo.GetInfo.ProjektManagementDataStore
            Return (From m In .MetaDataConfig Where m.Typ.ToLower = ts.ToLower AndAlso m.Name.ToLower = tk.ToLower AndAlso m.Hide = False Select m).FirstOrDefault
        End With
    End Function


    ''' <summary>
    ''' Zurückgeben der MetaData KeyConfig Liste
    ''' </summary>
    ''' <param name="metatyp">MetaDatenTyp</param>
    ''' <returns>Dictionary(Of String, MetaDataConfig)</returns>
    ''' <remarks></remarks>
    Public Function GetMetaDataKeyConfigList(metatyp As MetaDataTable) As Dictionary(Of String, MetaDataConfig)
        Dim ts = metatyp.ToString
        ' Keys keep the stored casing of Name. Two visible entries of the same type with equal
        ' names make ToDictionary throw an ArgumentException.
        Return (From m In ApplicationInfo.GetInfo.ProjektManagementDataStore.MetaDataConfig Where m.Typ.ToLower = ts.ToLower AndAlso m.Hide = False Select m).ToDictionary(Function(t) t.Name)
    End Function

#End Region


#Region "CynoDor MetaData"

    Public Function GetCynoDorMetaData() As IQueryable(Of CynoDorMetaData)
        Return DataStore.CynoDorMetaData()
    End Function


    Public Function GetCynoDorMetaData(key As CynoDorMetaDataKey) As String
        Return GetCynoDorMetaData(key.ToString)
    End Function

    Public Function GetCynoDorMetaData(key As CynoDorMetaDataKey, defaultValue As String) As String
        Dim value = GetCynoDorMetaData(key.ToString)
        ' Falls back to defaultValue whenever the IsEmpty extension judges the stored value empty.
        Return If(value.IsEmpty, defaultValue, value)
    End Function

    Public Function GetCynoDorMetaData(key As String) As String
        ' Matches the key exactly as given. A missing row yields Nothing through the
        ' null-conditional access instead of throwing.
        Return (From md In DataStore.CynoDorMetaData Where md.Key = key).FirstOrDefault?.Value
    End Function

    Public Sub SetCynoDorMetaData(key As CynoDorMetaDataKey, value As String, Optional autoSave As Boolean = False)
        SetCynoDorMetaData(key.ToString, value, autoSave)
    End Sub

    Public Sub SetCynoDorMetaData(key As CynoDorMetaDataKey, value As Object, Optional autoSave As Boolean = False)
        ' The value is converted with ToString, so passing Nothing raises a
        ' NullReferenceException.
        SetCynoDorMetaData(key.ToString, value.ToString, autoSave)
    End Sub

    Public Sub SetCynoDorMetaData(key As String, value As String, Optional autoSave As Boolean = False)
        ' An existing row is updated in place, and the assignment is skipped when the value is
        ' unchanged. A missing key adds a new row with a fresh Guid to the context.
        If (From m In DataStore.CynoDorMetaData Where m.Key = key).Count > 0 Then
            Dim metadata = (From m In DataStore.CynoDorMetaData Where m.Key = key).First
            If metadata.Value <> value Then
                metadata.Value = value
            End If
        Else
            Dim mtd As CynoDorMetaData = CynoDorMetaData.CreateCynoDorMetaData(Guid.NewGuid, key, value)
            DataStore.AddToCynoDorMetaData(mtd)
        End If
        ' Without autoSave the change stays pending in the context until SaveChanges runs.
        If autoSave Then SaveChanges()
    End Sub

    ''' <summary>
    ''' Einstellungen; Proxyserver Einstellung aus Datenbank auslesen (falls vorhanden) und den Proxyserver damit initialisieren
    ''' </summary>
    Public Function GetProxy() As IWebProxy

        '' Auslesen des Proxyservers aus den Einstellungen
        Dim proxyserver As String = String.Empty
        ' Only this first read is guarded: a failure is logged and leaves proxyserver empty, so
        ' Nothing is returned. Exceptions from the later reads propagate to the caller.
        Try
            proxyserver = GetCynoDorMetaData(CynoDorMetaDataKey.ProxyServer)
        Catch ex As Exception
            ApplicationInfo.GetInfo.Protocol.Write(ex)
        End Try


        If Not String.IsNullOrEmpty(proxyserver) Then
            Dim port As Integer
            ' A missing or non-numeric port leaves port at 0.
            Integer.TryParse(GetCynoDorMetaData(CynoDorMetaDataKey.ProxyPort), port)

            '' Auslesen des Proxy Port aus den Einstellungen, iniatilisieren mit 0, wenn der Wert nicht int ist

            '' Initialisieren des Proxy-Servers
            Dim myProxy As New WebProxy(proxyserver, port)

            '' Auslesen der By-Pass-Server-Einstellung
            Dim bypassOnLocal As Boolean = False
            ' The ProxySetting value is parsed as the bypass-on-local flag. Anything other than a
            ' Boolean string keeps it False.
            Boolean.TryParse(GetCynoDorMetaData(CynoDorMetaDataKey.ProxySetting), bypassOnLocal)


            '' Auslesen, ob Anmeldedaten verwendet werden sollen
            Dim useCredentials As Boolean = False
            Boolean.TryParse(GetCynoDorMetaData(CynoDorMetaDataKey.ProxyUseCredentials), useCredentials)


            myProxy.BypassProxyOnLocal = bypassOnLocal
            Dim user As String = GetCynoDorMetaData(CynoDorMetaDataKey.ProxyCredentialUserName)

            ' Explicit credentials need both a True flag and a non-empty user name, and the stored
            ' password is decrypted first. Otherwise the proxy authenticates with the current
            ' default credentials.
            If useCredentials AndAlso Not String.IsNullOrEmpty(user) Then

                '' Auslesen des User und
                Dim pw = Helper.DecryptPassword(GetCynoDorMetaData(CynoDorMetaDataKey.ProxyCredentialPassword))

                '' Passwort aus den Einstellungen.
                myProxy.Credentials = New NetworkCredential(user, pw)
            Else

                '' Aktuelle Anmeldedaten verwenden
                myProxy.UseDefaultCredentials = True
            End If

            '' Proxy-Server Übergeben
            Return myProxy
        Else
            ' Nothing signals that no proxy server is stored.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Does not use GetProxy. The client takes the operating system's proxy settings instead of the
    ''' stored ones.
    ''' </summary>
    Public Function GetCynoDorWebClientWithProxy() As System.Net.WebClient
        ''  Webclient starten
        Return New System.Net.WebClient With {
                .Proxy = System.Net.WebRequest.GetSystemWebProxy()
                }
    End Function
#End Region


    ''' <summary>
    ''' A project manager in the frozen state is reported as Incomplete at once. Otherwise the
    ''' overload below loads the group, with ignoreLicense False.
    ''' </summary>
    Public Shared Function GetGroupUserState(groupId As Guid, user As User) As GroupUserState
        If user.IsNotNull AndAlso groupId.IsNotNull Then
            Dim userState = user.GetUserState(ApplicationInfo.GetInfo.ApplicationType)
            If userState = UserState.ProjectManagerFrozen Then Return GroupUserState.Incomplete
            Return GetGroupUserState(groupId, Nothing, userState, False, user)
        Else
            Return GroupUserState.Incomplete
        End If
    End Function

    Public Shared Function GetGroupUserState(groupId As Guid, group As Group, userStat As UserState, ignoreLicense As Boolean, user As User) As GroupUserState
        ' A supplied group overrides groupId with its own GroupID.
        If group.IsNotNull Then groupId = group.GroupID
        If user.IsNotNull AndAlso groupId.IsNotNull Then
            If userStat = UserState.ProjectManagerFrozen Then Return GroupUserState.Incomplete
            ' With no group object, the group is loaded through a separate instance from
            ' ApplicationInfo, which is disposed once the state has been evaluated.
            If group Is Nothing Then
                Using pmmgr = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                    group = pmmgr.GetGroup(groupId)
                    Return GetGroupUserStateWithoutUserStateCheck(group, ignoreLicense, user)
                End Using
            Else
                Return GetGroupUserStateWithoutUserStateCheck(group, ignoreLicense, user)
            End If
        End If
        ' Reached when the user is missing or the group id fails the IsNotNull check.
        Return GroupUserState.Incomplete
    End Function


End Class
