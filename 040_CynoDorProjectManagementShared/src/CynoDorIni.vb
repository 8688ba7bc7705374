' Exposes the settings of an ini file as typed properties over the IniFile passed to the
' constructor, most of them in the section Allgemein. Some properties pass straight through and
' read or write the file on every get and set. Others read once into a private field and then
' write only when a new value differs from that field. The flags AutoStart, DeveloperMode and
' UseProxy are kept as the text "T" or "F" through private string properties that do this caching.
' Cached values live per instance, so once a cached value has been read, this instance no longer
' sees changes made to the file elsewhere.
Imports CynoDor.[Shared].Tools
Public Class CynoDorIni
    ''' <summary>
    ''' Set only through its backing field in the constructor; every property below goes through it,
    ''' so it must not be Nothing.
    ''' </summary>
    ReadOnly Property Ini As IniFile

    ''' <summary>
    ''' Caches the raw "T"/"F" text; Nothing or empty means not read yet, so the next get goes to
    ''' the ini.
    ''' </summary>
    Private _autoStartIni As String
    ''' <summary>
    ''' Turns the cached text into a Boolean through ToBool, and a Boolean back into "T" or "F", so
    ''' a set through this property only ever writes one of those two letters.
    ''' </summary>
    Property AutoStart As Boolean
        Get
            Return AutoStartIni.ToBool
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                AutoStartIni = "T"
            Else
                AutoStartIni = "F"
            End If
        End Set
    End Property

    Private Property AutoStartIni As String
        Get
            ' The ini is read only while the cache is empty, and the default "F" applies when the
            ' key is missing; after that first read, later edits to the file are not seen by this
            ' instance.
            If String.IsNullOrEmpty(_autoStartIni) Then
                _autoStartIni = Ini.GetString("Allgemein", "AutoStart", "F")
            End If
            Return _autoStartIni
        End Get
        Set(ByVal value As String)
            ' Writes only when the text differs from the cache, so setting the same value twice
            ' touches the file once; before the first read the cache is empty, so any non-empty
            ' value is written.
            If _autoStartIni <> value Then
                _autoStartIni = value
                Ini.WriteString("Allgemein", "AutoStart", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This and the other uncached properties go to the ini on every access, so each get returns
    ''' what the IniFile gives at that moment.
    ''' </summary>
    Property CommandArgsMapinfoVersion As String
        Get
            Return Ini.GetString("Allgemein", "CommandArgsMapinfoVersion", "")
        End Get
        Set(value As String)
            Ini.WriteString("Allgemein", "CommandArgsMapinfoVersion", value)
        End Set
    End Property

    Property UseMultiCynoDorManagement As Boolean
        Get
            Return Ini.GetBoolean("Allgemein", "UseMultiCynoDorManagement", False)
        End Get
        Set(ByVal value As Boolean)
            Ini.WriteBoolean("Allgemein", "UseMultiCynoDorManagement", value)
        End Set
    End Property

    Property UseMultiMapInfoExecutable As Boolean
        Get
            Return Ini.GetBoolean("Allgemein", "UseMultiMapInfoExecutable", False)
        End Get
        Set(ByVal value As Boolean)
            Ini.WriteBoolean("Allgemein", "UseMultiMapInfoExecutable", value)
        End Set
    End Property

    Property ShowHideTables As Boolean
        Get
            Return Ini.GetBoolean("Allgemein", "ShowHideTables", False)
        End Get
        Set(ByVal value As Boolean)
            Ini.WriteBoolean("Allgemein", "ShowHideTables", value)
        End Set
    End Property

    Property CynoDorDir As String
        Get
            Return Ini.GetString("Allgemein", "CynoDorDir", "")
        End Get
        Set(ByVal value As String)
            Ini.WriteString("Allgemein", "CynoDorDir", value)
        End Set
    End Property

    Property ReportPfad As String
        Get
            Return Ini.GetString("Allgemein", "ReportPfad", "")
        End Get
        Set(ByVal value As String)
            Ini.WriteString("Allgemein", "ReportPfad", value)
        End Set
    End Property

    Property ClipExportDestinationPath As String
        Get
            Return Ini.GetString("ClipExport", "DestinationPath", "")
        End Get
        Set(ByVal value As String)
            Ini.WriteString("ClipExport", "DestinationPath", value)
        End Set
    End Property

    Property Sprache As String
        Get
            ' When the stored value is missing or empty, "Deutsch" is written as the stored
            ' language, yet this call still returns the empty text it read.
            Dim retStr = Ini.GetString("CountrySettings", "Sprache", "")
            If String.IsNullOrEmpty(retStr) Then
                Ini.WriteString("CountrySettings", "Sprache", "Deutsch")
            End If
            Return retStr
        End Get
        Set(ByVal value As String)
            Ini.WriteString("CountrySettings", "Sprache", value)
        End Set
    End Property

    ''' <summary>
    ''' Returned when multi-management is off or the key is missing, so callers get a non-empty name
    ''' in those cases.
    ''' </summary>
    Private Const DefaultCynoDorManagement As String = "[Default]"

    Property CynoDorManagement As String
        Get
            ' UseMultiCynoDorManagement is itself read from the ini on each get, so switching it
            ' takes effect at once; while it is off, any stored CynoDorManagement value is
            ' ignored.
            If UseMultiCynoDorManagement = True Then
                Return Ini.GetString("Allgemein", "CynoDorManagement", DefaultCynoDorManagement)
            Else
                Return DefaultCynoDorManagement
            End If
        End Get
        Set(ByVal value As String)
            ' Null or empty names are dropped, so the stored name cannot be cleared through this
            ' setter; a name is written even while multi-management is off and only shows once it
            ' is turned on.
            If String.IsNullOrEmpty(value) = False Then
                Ini.WriteString("Allgemein", "CynoDorManagement", value)
            End If
        End Set
    End Property

    Private _lastUser As String
    Property LastUser As String
        Get
            ' Same read-once cache as the AutoStart text, kept under the key LetzterUser; an empty
            ' cached user is read from the ini again on the next get.
            If String.IsNullOrEmpty(_lastUser) Then
                _lastUser = Ini.GetString("Allgemein", "LetzterUser", "")
            End If
            Return _lastUser
        End Get
        Set(ByVal value As String)
            If _lastUser <> value Then
                _lastUser = value
                Ini.WriteString("Allgemein", "LetzterUser", value)
            End If
        End Set
    End Property

    Private _lastProject As String
    ''' <summary>
    ''' Stored under the key LastProject, and the id below under LastProjectID, not under keys named
    ''' like the properties.
    ''' </summary>
    Property LastGroupCollection As String
        Get
            If String.IsNullOrEmpty(_lastProject) Then
                _lastProject = Ini.GetString("Allgemein", "LastProject", "")
            End If
            Return _lastProject
        End Get
        Set(ByVal value As String)
            If _lastProject <> value Then
                _lastProject = value
                Ini.WriteString("Allgemein", "LastProject", value)
            End If
        End Set
    End Property

    Private _lastProjectId As String
    Property LastGroupCollectionId As String
        Get
            If String.IsNullOrEmpty(_lastProjectId) Then
                _lastProjectId = Ini.GetString("Allgemein", "LastProjectID", "")
            End If
            Return _lastProjectId
        End Get
        Set(ByVal value As String)
            If _lastProjectId <> value Then
                _lastProjectId = value
                Ini.WriteString("Allgemein", "LastProjectID", value)
            End If
        End Set
    End Property

    Private _projectLastGroupCollectionId As String
    Property ProjectLastGroupCollectionId As String
        Get
            If String.IsNullOrEmpty(_projectLastGroupCollectionId) Then
                _projectLastGroupCollectionId = Ini.GetString("Allgemein", "ProjectLastGroupCollectionID", "")
            End If
            Return _projectLastGroupCollectionId
        End Get
        Set(ByVal value As String)
            If _projectLastGroupCollectionId <> value Then
                _projectLastGroupCollectionId = value
                Ini.WriteString("Allgemein", "ProjectLastGroupCollectionID", value)
            End If
        End Set
    End Property

    Private _cityLastGroupCollectionId As String
    Property CityLastGroupCollectionId As String
        Get
            If String.IsNullOrEmpty(_cityLastGroupCollectionId) Then
                _cityLastGroupCollectionId = Ini.GetString("Allgemein", "CityLastGroupCollectionID", "")
            End If
            Return _cityLastGroupCollectionId
        End Get
        Set(ByVal value As String)
            If _cityLastGroupCollectionId <> value Then
                _cityLastGroupCollectionId = value
                Ini.WriteString("Allgemein", "CityLastGroupCollectionID", value)
            End If
        End Set
    End Property

    Private _internetcityLastUrl As String
    Property InternetCityLastUrl As String
        Get
            If String.IsNullOrEmpty(_internetcityLastUrl) Then
                _internetcityLastUrl = Ini.GetString("Allgemein", "InternetCityLastGroupCollectionID", "")
            End If
            Return _internetcityLastUrl
        End Get
        Set(ByVal value As String)
            If _internetcityLastUrl <> value Then
                _internetcityLastUrl = value
                Ini.WriteString("Allgemein", "InternetCityLastGroupCollectionID", value)
            End If
        End Set
    End Property

    Property LoadGroupCollectionId As String
        Get
            Return Ini.GetString("Allgemein", "LoadGroupCollectionID", "")
        End Get
        Set(ByVal value As String)
            ' Nothing is turned into an empty string before writing, so clearing the value writes
            ' an empty key rather than passing Nothing on.
            If String.IsNullOrEmpty(value) Then
                value = ""
            End If
            Ini.WriteString("Allgemein", "LoadGroupCollectionID", value)
        End Set
    End Property

    Private _lastWorkbooks As List(Of String)
    Property LastWorkbooks As List(Of String)
        Get
            ' Built once from the keys Workbook0 to Workbook9 of the section "last Workbooks";
            ' empty keys are skipped, so the list has at most 10 entries, and an entry's index
            ' need not match its key number (keys 0 and 3 set give a list of two, at indexes 0 and
            ' 1).
            If _lastWorkbooks Is Nothing Then
                _lastWorkbooks = New List(Of String)
                Dim i = 0
                Dim val As String
                Do
                    val = Ini.GetString("last Workbooks", "Workbook" & i, "")
                    If String.IsNullOrEmpty(val) = False Then
                        _lastWorkbooks.Add(val)
                    End If
                    i += 1
                Loop Until i = 10
            End If

            Return _lastWorkbooks
        End Get
        Set(ByVal value As List(Of String))
            ' The given list itself becomes the cache, so later changes to it show in the getter
            ' but are not written; value must not be Nothing, or value.Count throws.
            _lastWorkbooks = value
            ' Entry i goes to the key "Workbook" & i; empty entries are not written and leave
            ' their key as it was, and entries past index 9 go to keys the getter does not read.
            For i As Integer = 0 To (value.Count - 1)
                Dim val As String
                val = value(i)
                If String.IsNullOrEmpty(val) = False Then
                    Ini.WriteString("last Workbooks", "Workbook" & i, val)
                End If
            Next
        End Set
    End Property

    Private _cynoDorVersion As Integer
    Property CynoDorVersion As Integer
        Get
            ' Comparing an Integer with Nothing tests for 0, so a stored version of 0 is read from
            ' the ini again on every get.
            If _cynoDorVersion = Nothing Then
                _cynoDorVersion = Ini.GetInteger("Allgemein", "VersionProject", 0)
            End If
            Return _cynoDorVersion
        End Get
        Set(ByVal value As Integer)
            If _cynoDorVersion <> value Then
                _cynoDorVersion = value
                Ini.WriteInteger("Allgemein", "VersionProject", value)
            End If
        End Set
    End Property

    Property IntegratedSecurity As Boolean
        Get
            Return Ini.GetBoolean("Allgemein", "IntegratedSecurity", False)
        End Get
        Set(ByVal value As Boolean)
            Ini.WriteBoolean("Allgemein", "IntegratedSecurity", value)
        End Set
    End Property

#Region "DebugType"
    ''' <summary>
    ''' These numbers are what DebugType writes to and reads from the ini.
    ''' </summary>
    Public Enum DebugTypeEnum As Integer
        None = 0
        File = 1
        Database = 2
        ' Name 042 (CynoDor.Project2) uses: also writes what is saved, beside the log.
        Anamnese = 3
    End Enum
    ''' <summary>
    ''' A separate flag is needed because None is 0 and a valid cached value, so the field alone
    ''' cannot tell "not read yet" from None.
    ''' </summary>
    Private Property DebugTypeInit As Boolean
    Private _debugType As DebugTypeEnum
    Public Property DebugType() As DebugTypeEnum
        Get
            If DebugTypeInit = False Then
                ' Only 1 and 2 are mapped; any other number, including 3 for Anamnese, reads back
                ' as None, although a set to Anamnese keeps that value cached in this instance.
                Select Case Ini.GetInteger("Allgemein", "DebugType", 0)
                    Case 1
                        _debugType = DebugTypeEnum.File
                    Case 2
                        _debugType = DebugTypeEnum.Database
                    Case Else
                        _debugType = DebugTypeEnum.None
                End Select

                DebugTypeInit = True
            End If
            Return _debugType
        End Get
        Set(value As DebugTypeEnum)
            ' Compares with the getter, so the ini value is read before the first set.
            If DebugType <> value Then
                _debugType = value
                Ini.WriteInteger("Allgemein", "DebugType", value)
            End If
        End Set
    End Property
#End Region

    Property DeveloperMode As Boolean
        Get
            ' Same "T"/"F" scheme as AutoStart, but kept in the section "CynoDor Developer".
            Return DeveloperModeIni.ToBool
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                DeveloperModeIni = "T"
            Else
                DeveloperModeIni = "F"
            End If
        End Set
    End Property

    Private _developerModeIni As String
    Private Property DeveloperModeIni As String
        Get
            If String.IsNullOrEmpty(_developerModeIni) Then
                _developerModeIni = Ini.GetString("CynoDor Developer", "DeveloperMode", "F")
            End If
            Return _developerModeIni
        End Get
        Set(ByVal value As String)
            If _developerModeIni <> value Then
                _developerModeIni = value
                Ini.WriteString("CynoDor Developer", "DeveloperMode", value)
            End If
        End Set
    End Property

    Private _UseProxyIni As String
    Property UseProxy As Boolean
        Get
            Return UseProxyIni.ToBool
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                UseProxyIni = "T"
            Else
                UseProxyIni = "F"
            End If
        End Set
    End Property

    Private Property UseProxyIni As String
        Get
            If String.IsNullOrEmpty(_UseProxyIni) Then
                _UseProxyIni = Ini.GetString("Allgemein", "UseProxy", "F")
            End If
            Return _UseProxyIni
        End Get
        Set(ByVal value As String)
            If _UseProxyIni <> value Then
                _UseProxyIni = value
                Ini.WriteString("Allgemein", "UseProxy", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' These numbers are what LoginType writes. Aliases share values: CynoDorLogin, MapInfoLogin
    ''' and ShowNoLoginMakeUI are all 1, so they cannot be told apart once stored or compared.
    ''' </summary>
    Public Enum LoginTypeEnum As Integer
        None = -1
        ShowLogin = 0
        ShowNoLoginMakeUI = 1
        MakeUI = 2
        ' Names 042 (CynoDor.Project2) uses: the Windows user logs in (the default), or the last user again.
        ByWindowsRights = ShowLogin
        ByLastUser = 3
        ByLastUserAndGroupCollection = 4
        ' Names 021 (the starter) uses: no login state yet; MapInfo started by the starter after its login (with
        ' Project.mbx, or Project.mbx into a running MapInfo); CynoDor already running (plug-in main).
        _unknown_ = None
        CynoDorLogin = ShowNoLoginMakeUI
        MapInfoLogin = ShowNoLoginMakeUI
        PlugIn = MakeUI
    End Enum

    Dim _ApplicationTyp As Integer
    Property ApplicationTyp As Integer
        Get
            ' A cached value of 0 or less is read again on every get, so only positive types stay
            ' cached; a missing key gives 0.
            If _ApplicationTyp <= 0 Then
                _ApplicationTyp = Ini.GetInteger("Allgemein", "ApplicationTyp", 0)
            End If
            Return _ApplicationTyp
        End Get
        Set(value As Integer)
            If _ApplicationTyp <> value Then
                _ApplicationTyp = value
                Ini.WriteInteger("Allgemein", "ApplicationTyp", value)
            End If
        End Set
    End Property

    Property TouchScreen As Boolean
        Get
            Return Ini.GetBoolean("Allgemein", "TouchScreen", False)
        End Get
        Set(ByVal value As Boolean)
            Ini.WriteBoolean("Allgemein", "TouchScreen", value)
        End Set
    End Property

    Property UseOldIconStyle As Boolean
        Get
            Return Ini.GetBoolean("Allgemein", "UseOldIconStyle", False)
        End Get
        Set(ByVal value As Boolean)
            Ini.WriteBoolean("Allgemein", "UseOldIconStyle", value)
        End Set
    End Property

    Property ShowSpatialSearch As Boolean
        Get
            Return Ini.GetBoolean("Allgemein", "ShowSpatialSearch", False)
        End Get
        Set(ByVal value As Boolean)
            Ini.WriteBoolean("Allgemein", "ShowSpatialSearch", value)
        End Set
    End Property

    Property LoginType As LoginTypeEnum
        Get
            ' Read on every get; a missing key gives 0, which is ShowLogin (also ByWindowsRights).
            ' Numbers outside -1 to 2, such as 3 for ByLastUser or 4 for
            ' ByLastUserAndGroupCollection, come back as None.
            Dim loginTypeInt = Ini.GetInteger("Allgemein", "LoginType", 0)
            Select Case loginTypeInt
                Case -1
                    Return LoginTypeEnum.None
                Case 0
                    Return LoginTypeEnum.ShowLogin
                Case 1
                    Return LoginTypeEnum.ShowNoLoginMakeUI
                Case 2
                    Return LoginTypeEnum.MakeUI
                Case Else
                    Return LoginTypeEnum.None
            End Select

        End Get
        Set(ByVal value As LoginTypeEnum)
            ' The enum is written as its integer, so setting ByLastUser stores 3, which the getter
            ' then maps to None.
            Ini.WriteInteger("Allgemein", "LoginType", value)
        End Set
    End Property

    Public Sub New(ByVal ini As IniFile)
        ' Nothing is read here; the ini is first touched by the first property access.
        _Ini = ini
    End Sub

End Class
