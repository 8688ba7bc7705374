Public Class CynoDor_ProjektManagementDataStore
    Inherits System.Data.Entity.Core.Objects.ObjectContext
    Public Sub New()
        MyBase.New("name=CynoDor_ProjektManagementDataStore", "CynoDor_ProjektManagementDataStore")
    End Sub

    Public Sub New(ByVal connectionString As String)
        MyBase.New(connectionString, "CynoDor_ProjektManagementDataStore")
    End Sub

    Public Sub New(ByVal connection As System.Data.Entity.Core.EntityClient.EntityConnection)
        MyBase.New(connection, "CynoDor_ProjektManagementDataStore")
    End Sub

    Public ReadOnly Property DatabasePath() As System.Data.Entity.Core.Objects.ObjectSet(Of DatabasePath)
        Get
            If (_DatabasePath Is Nothing) Then
                _DatabasePath = MyBase.CreateObjectSet(Of DatabasePath)("DatabasePath")
            End If
            Return _DatabasePath
        End Get
    End Property
    Private _DatabasePath As System.Data.Entity.Core.Objects.ObjectSet(Of DatabasePath)

    Public ReadOnly Property FilePath() As System.Data.Entity.Core.Objects.ObjectSet(Of FilePath)
        Get
            If (_FilePath Is Nothing) Then
                _FilePath = MyBase.CreateObjectSet(Of FilePath)("FilePath")
            End If
            Return _FilePath
        End Get
    End Property
    Private _FilePath As System.Data.Entity.Core.Objects.ObjectSet(Of FilePath)

    Public ReadOnly Property CynoDorApplication() As System.Data.Entity.Core.Objects.ObjectSet(Of CynoDorApplication)
        Get
            If (_CynoDorApplication Is Nothing) Then
                _CynoDorApplication = MyBase.CreateObjectSet(Of CynoDorApplication)("CynoDorApplication")
            End If
            Return _CynoDorApplication
        End Get
    End Property
    Private _CynoDorApplication As System.Data.Entity.Core.Objects.ObjectSet(Of CynoDorApplication)

    Public ReadOnly Property [Group]() As System.Data.Entity.Core.Objects.ObjectSet(Of [Group])
        Get
            If (_Group Is Nothing) Then
                _Group = MyBase.CreateObjectSet(Of [Group])("Group")
            End If
            Return _Group
        End Get
    End Property
    Private _Group As System.Data.Entity.Core.Objects.ObjectSet(Of [Group])

    Public ReadOnly Property [Table]() As System.Data.Entity.Core.Objects.ObjectSet(Of [Table])
        Get
            If (_Table Is Nothing) Then
                _Table = MyBase.CreateObjectSet(Of [Table])("Table")
            End If
            Return _Table
        End Get
    End Property
    Private _Table As System.Data.Entity.Core.Objects.ObjectSet(Of [Table])

    Public ReadOnly Property User() As System.Data.Entity.Core.Objects.ObjectSet(Of User)
        Get
            If (_User Is Nothing) Then
                _User = MyBase.CreateObjectSet(Of User)("User")
            End If
            Return _User
        End Get
    End Property
    Private _User As System.Data.Entity.Core.Objects.ObjectSet(Of User)

    Public ReadOnly Property UserAppData() As System.Data.Entity.Core.Objects.ObjectSet(Of UserAppData)
        Get
            If (_UserAppData Is Nothing) Then
                _UserAppData = MyBase.CreateObjectSet(Of UserAppData)("UserAppData")
            End If
            Return _UserAppData
        End Get
    End Property
    Private _UserAppData As System.Data.Entity.Core.Objects.ObjectSet(Of UserAppData)

    Public ReadOnly Property UserGroup() As System.Data.Entity.Core.Objects.ObjectSet(Of UserGroup)
        Get
            If (_UserGroup Is Nothing) Then
                _UserGroup = MyBase.CreateObjectSet(Of UserGroup)("UserGroup")
            End If
            Return _UserGroup
        End Get
    End Property
    Private _UserGroup As System.Data.Entity.Core.Objects.ObjectSet(Of UserGroup)

    Public ReadOnly Property UserUserGroup() As System.Data.Entity.Core.Objects.ObjectSet(Of UserUserGroup)
        Get
            If (_UserUserGroup Is Nothing) Then
                _UserUserGroup = MyBase.CreateObjectSet(Of UserUserGroup)("UserUserGroup")
            End If
            Return _UserUserGroup
        End Get
    End Property
    Private _UserUserGroup As System.Data.Entity.Core.Objects.ObjectSet(Of UserUserGroup)

    Public ReadOnly Property GroupMetaData() As System.Data.Entity.Core.Objects.ObjectSet(Of GroupMetaData)
        Get
            If (_GroupMetaData Is Nothing) Then
                _GroupMetaData = MyBase.CreateObjectSet(Of GroupMetaData)("GroupMetaData")
            End If
            Return _GroupMetaData
        End Get
    End Property
    Private _GroupMetaData As System.Data.Entity.Core.Objects.ObjectSet(Of GroupMetaData)

    Public ReadOnly Property TableMetaData() As System.Data.Entity.Core.Objects.ObjectSet(Of TableMetaData)
        Get
            If (_TableMetaData Is Nothing) Then
                _TableMetaData = MyBase.CreateObjectSet(Of TableMetaData)("TableMetaData")
            End If
            Return _TableMetaData
        End Get
    End Property
    Private _TableMetaData As System.Data.Entity.Core.Objects.ObjectSet(Of TableMetaData)

    Public ReadOnly Property UserInterface() As System.Data.Entity.Core.Objects.ObjectSet(Of UserInterface)
        Get
            If (_UserInterface Is Nothing) Then
                _UserInterface = MyBase.CreateObjectSet(Of UserInterface)("UserInterface")
            End If
            Return _UserInterface
        End Get
    End Property
    Private _UserInterface As System.Data.Entity.Core.Objects.ObjectSet(Of UserInterface)

    Public ReadOnly Property UserAddressDataConfig() As System.Data.Entity.Core.Objects.ObjectSet(Of UserAddressDataConfig)
        Get
            If (_UserAddressDataConfig Is Nothing) Then
                _UserAddressDataConfig = MyBase.CreateObjectSet(Of UserAddressDataConfig)("UserAddressDataConfig")
            End If
            Return _UserAddressDataConfig
        End Get
    End Property
    Private _UserAddressDataConfig As System.Data.Entity.Core.Objects.ObjectSet(Of UserAddressDataConfig)

    Public ReadOnly Property GroupMacro() As System.Data.Entity.Core.Objects.ObjectSet(Of GroupMacro)
        Get
            If (_GroupMacro Is Nothing) Then
                _GroupMacro = MyBase.CreateObjectSet(Of GroupMacro)("GroupMacro")
            End If
            Return _GroupMacro
        End Get
    End Property
    Private _GroupMacro As System.Data.Entity.Core.Objects.ObjectSet(Of GroupMacro)

    Public ReadOnly Property Macro() As System.Data.Entity.Core.Objects.ObjectSet(Of Macro)
        Get
            If (_Macro Is Nothing) Then
                _Macro = MyBase.CreateObjectSet(Of Macro)("Macro")
            End If
            Return _Macro
        End Get
    End Property
    Private _Macro As System.Data.Entity.Core.Objects.ObjectSet(Of Macro)

    Public ReadOnly Property CynoDorMetaData() As System.Data.Entity.Core.Objects.ObjectSet(Of CynoDorMetaData)
        Get
            If (_CynoDorMetaData Is Nothing) Then
                _CynoDorMetaData = MyBase.CreateObjectSet(Of CynoDorMetaData)("CynoDorMetaData")
            End If
            Return _CynoDorMetaData
        End Get
    End Property
    Private _CynoDorMetaData As System.Data.Entity.Core.Objects.ObjectSet(Of CynoDorMetaData)

    Public ReadOnly Property TableRelation() As System.Data.Entity.Core.Objects.ObjectSet(Of TableRelation)
        Get
            If (_TableRelation Is Nothing) Then
                _TableRelation = MyBase.CreateObjectSet(Of TableRelation)("TableRelation")
            End If
            Return _TableRelation
        End Get
    End Property
    Private _TableRelation As System.Data.Entity.Core.Objects.ObjectSet(Of TableRelation)

    Public ReadOnly Property GroupUser() As System.Data.Entity.Core.Objects.ObjectSet(Of GroupUser)
        Get
            If (_GroupUser Is Nothing) Then
                _GroupUser = MyBase.CreateObjectSet(Of GroupUser)("GroupUser")
            End If
            Return _GroupUser
        End Get
    End Property
    Private _GroupUser As System.Data.Entity.Core.Objects.ObjectSet(Of GroupUser)

    Public ReadOnly Property GroupUserGroup() As System.Data.Entity.Core.Objects.ObjectSet(Of GroupUserGroup)
        Get
            If (_GroupUserGroup Is Nothing) Then
                _GroupUserGroup = MyBase.CreateObjectSet(Of GroupUserGroup)("GroupUserGroup")
            End If
            Return _GroupUserGroup
        End Get
    End Property
    Private _GroupUserGroup As System.Data.Entity.Core.Objects.ObjectSet(Of GroupUserGroup)

    Public ReadOnly Property ColumnMetaData() As System.Data.Entity.Core.Objects.ObjectSet(Of ColumnMetaData)
        Get
            If (_ColumnMetaData Is Nothing) Then
                _ColumnMetaData = MyBase.CreateObjectSet(Of ColumnMetaData)("ColumnMetaData")
            End If
            Return _ColumnMetaData
        End Get
    End Property
    Private _ColumnMetaData As System.Data.Entity.Core.Objects.ObjectSet(Of ColumnMetaData)

    Public ReadOnly Property Debug() As System.Data.Entity.Core.Objects.ObjectSet(Of Debug)
        Get
            If (_Debug Is Nothing) Then
                _Debug = MyBase.CreateObjectSet(Of Debug)("Debug")
            End If
            Return _Debug
        End Get
    End Property
    Private _Debug As System.Data.Entity.Core.Objects.ObjectSet(Of Debug)

    Public ReadOnly Property InternetCityProjekt() As System.Data.Entity.Core.Objects.ObjectSet(Of InternetCityProjekt)
        Get
            If (_InternetCityProjekt Is Nothing) Then
                _InternetCityProjekt = MyBase.CreateObjectSet(Of InternetCityProjekt)("InternetCityProjekt")
            End If
            Return _InternetCityProjekt
        End Get
    End Property
    Private _InternetCityProjekt As System.Data.Entity.Core.Objects.ObjectSet(Of InternetCityProjekt)

    Public ReadOnly Property InternetCityProjektMetaData() As System.Data.Entity.Core.Objects.ObjectSet(Of InternetCityProjektMetaData)
        Get
            If (_InternetCityProjektMetaData Is Nothing) Then
                _InternetCityProjektMetaData = MyBase.CreateObjectSet(Of InternetCityProjektMetaData)("InternetCityProjektMetaData")
            End If
            Return _InternetCityProjektMetaData
        End Get
    End Property
    Private _InternetCityProjektMetaData As System.Data.Entity.Core.Objects.ObjectSet(Of InternetCityProjektMetaData)

    Public ReadOnly Property InternetCityProjektGroupMetaData() As System.Data.Entity.Core.Objects.ObjectSet(Of InternetCityProjektGroupMetaData)
        Get
            If (_InternetCityProjektGroupMetaData Is Nothing) Then
                _InternetCityProjektGroupMetaData = MyBase.CreateObjectSet(Of InternetCityProjektGroupMetaData)("InternetCityProjektGroupMetaData")
            End If
            Return _InternetCityProjektGroupMetaData
        End Get
    End Property
    Private _InternetCityProjektGroupMetaData As System.Data.Entity.Core.Objects.ObjectSet(Of InternetCityProjektGroupMetaData)

    Public ReadOnly Property InternetCityProjektUser() As System.Data.Entity.Core.Objects.ObjectSet(Of InternetCityProjektUser)
        Get
            If (_InternetCityProjektUser Is Nothing) Then
                _InternetCityProjektUser = MyBase.CreateObjectSet(Of InternetCityProjektUser)("InternetCityProjektUser")
            End If
            Return _InternetCityProjektUser
        End Get
    End Property
    Private _InternetCityProjektUser As System.Data.Entity.Core.Objects.ObjectSet(Of InternetCityProjektUser)

    Public ReadOnly Property InternetCityProjektUserGroup() As System.Data.Entity.Core.Objects.ObjectSet(Of InternetCityProjektUserGroup)
        Get
            If (_InternetCityProjektUserGroup Is Nothing) Then
                _InternetCityProjektUserGroup = MyBase.CreateObjectSet(Of InternetCityProjektUserGroup)("InternetCityProjektUserGroup")
            End If
            Return _InternetCityProjektUserGroup
        End Get
    End Property
    Private _InternetCityProjektUserGroup As System.Data.Entity.Core.Objects.ObjectSet(Of InternetCityProjektUserGroup)

    Public ReadOnly Property GroupCollection() As System.Data.Entity.Core.Objects.ObjectSet(Of GroupCollection)
        Get
            If (_GroupCollection Is Nothing) Then
                _GroupCollection = MyBase.CreateObjectSet(Of GroupCollection)("GroupCollection")
            End If
            Return _GroupCollection
        End Get
    End Property
    Private _GroupCollection As System.Data.Entity.Core.Objects.ObjectSet(Of GroupCollection)

    Public ReadOnly Property GroupCollectionGroup() As System.Data.Entity.Core.Objects.ObjectSet(Of GroupCollectionGroup)
        Get
            If (_GroupCollectionGroup Is Nothing) Then
                _GroupCollectionGroup = MyBase.CreateObjectSet(Of GroupCollectionGroup)("GroupCollectionGroup")
            End If
            Return _GroupCollectionGroup
        End Get
    End Property
    Private _GroupCollectionGroup As System.Data.Entity.Core.Objects.ObjectSet(Of GroupCollectionGroup)

    Public ReadOnly Property MacroUser() As System.Data.Entity.Core.Objects.ObjectSet(Of MacroUser)
        Get
            If (_MacroUser Is Nothing) Then
                _MacroUser = MyBase.CreateObjectSet(Of MacroUser)("MacroUser")
            End If
            Return _MacroUser
        End Get
    End Property
    Private _MacroUser As System.Data.Entity.Core.Objects.ObjectSet(Of MacroUser)

    Public ReadOnly Property MacroUserGroup() As System.Data.Entity.Core.Objects.ObjectSet(Of MacroUserGroup)
        Get
            If (_MacroUserGroup Is Nothing) Then
                _MacroUserGroup = MyBase.CreateObjectSet(Of MacroUserGroup)("MacroUserGroup")
            End If
            Return _MacroUserGroup
        End Get
    End Property
    Private _MacroUserGroup As System.Data.Entity.Core.Objects.ObjectSet(Of MacroUserGroup)

    Public ReadOnly Property StaticLabel() As System.Data.Entity.Core.Objects.ObjectSet(Of StaticLabel)
        Get
            If (_StaticLabel Is Nothing) Then
                _StaticLabel = MyBase.CreateObjectSet(Of StaticLabel)("StaticLabel")
            End If
            Return _StaticLabel
        End Get
    End Property
    Private _StaticLabel As System.Data.Entity.Core.Objects.ObjectSet(Of StaticLabel)

    Public ReadOnly Property TableStyle() As System.Data.Entity.Core.Objects.ObjectSet(Of TableStyle)
        Get
            If (_TableStyle Is Nothing) Then
                _TableStyle = MyBase.CreateObjectSet(Of TableStyle)("TableStyle")
            End If
            Return _TableStyle
        End Get
    End Property
    Private _TableStyle As System.Data.Entity.Core.Objects.ObjectSet(Of TableStyle)

    Public ReadOnly Property License() As System.Data.Entity.Core.Objects.ObjectSet(Of License)
        Get
            If (_License Is Nothing) Then
                _License = MyBase.CreateObjectSet(Of License)("License")
            End If
            Return _License
        End Get
    End Property
    Private _License As System.Data.Entity.Core.Objects.ObjectSet(Of License)

    Public ReadOnly Property LicenseLog() As System.Data.Entity.Core.Objects.ObjectSet(Of LicenseLog)
        Get
            If (_LicenseLog Is Nothing) Then
                _LicenseLog = MyBase.CreateObjectSet(Of LicenseLog)("LicenseLog")
            End If
            Return _LicenseLog
        End Get
    End Property
    Private _LicenseLog As System.Data.Entity.Core.Objects.ObjectSet(Of LicenseLog)

    Public ReadOnly Property RecycleBinTable() As System.Data.Entity.Core.Objects.ObjectSet(Of RecycleBinTable)
        Get
            If (_RecycleBinTable Is Nothing) Then
                _RecycleBinTable = MyBase.CreateObjectSet(Of RecycleBinTable)("RecycleBinTable")
            End If
            Return _RecycleBinTable
        End Get
    End Property
    Private _RecycleBinTable As System.Data.Entity.Core.Objects.ObjectSet(Of RecycleBinTable)

    Public ReadOnly Property Synchronisation() As System.Data.Entity.Core.Objects.ObjectSet(Of Synchronisation)
        Get
            If (_Synchronisation Is Nothing) Then
                _Synchronisation = MyBase.CreateObjectSet(Of Synchronisation)("Synchronisation")
            End If
            Return _Synchronisation
        End Get
    End Property
    Private _Synchronisation As System.Data.Entity.Core.Objects.ObjectSet(Of Synchronisation)

    Public ReadOnly Property GroupFolder() As System.Data.Entity.Core.Objects.ObjectSet(Of GroupFolder)
        Get
            If (_GroupFolder Is Nothing) Then
                _GroupFolder = MyBase.CreateObjectSet(Of GroupFolder)("GroupFolder")
            End If
            Return _GroupFolder
        End Get
    End Property
    Private _GroupFolder As System.Data.Entity.Core.Objects.ObjectSet(Of GroupFolder)

    Public ReadOnly Property GroupFolderMetaData() As System.Data.Entity.Core.Objects.ObjectSet(Of GroupFolderMetaData)
        Get
            If (_GroupFolderMetaData Is Nothing) Then
                _GroupFolderMetaData = MyBase.CreateObjectSet(Of GroupFolderMetaData)("GroupFolderMetaData")
            End If
            Return _GroupFolderMetaData
        End Get
    End Property
    Private _GroupFolderMetaData As System.Data.Entity.Core.Objects.ObjectSet(Of GroupFolderMetaData)

    Public ReadOnly Property UserMetaData() As System.Data.Entity.Core.Objects.ObjectSet(Of UserMetaData)
        Get
            If (_UserMetaData Is Nothing) Then
                _UserMetaData = MyBase.CreateObjectSet(Of UserMetaData)("UserMetaData")
            End If
            Return _UserMetaData
        End Get
    End Property
    Private _UserMetaData As System.Data.Entity.Core.Objects.ObjectSet(Of UserMetaData)

    Public ReadOnly Property MetaDataConfig() As System.Data.Entity.Core.Objects.ObjectSet(Of MetaDataConfig)
        Get
            If (_MetaDataConfig Is Nothing) Then
                _MetaDataConfig = MyBase.CreateObjectSet(Of MetaDataConfig)("MetaDataConfig")
            End If
            Return _MetaDataConfig
        End Get
    End Property
    Private _MetaDataConfig As System.Data.Entity.Core.Objects.ObjectSet(Of MetaDataConfig)

    Public ReadOnly Property View_Group_User() As System.Data.Entity.Core.Objects.ObjectSet(Of View_Group_User)
        Get
            If (_View_Group_User Is Nothing) Then
                _View_Group_User = MyBase.CreateObjectSet(Of View_Group_User)("View_Group_User")
            End If
            Return _View_Group_User
        End Get
    End Property
    Private _View_Group_User As System.Data.Entity.Core.Objects.ObjectSet(Of View_Group_User)

    Public ReadOnly Property View_Group_UserGroup() As System.Data.Entity.Core.Objects.ObjectSet(Of View_Group_UserGroup)
        Get
            If (_View_Group_UserGroup Is Nothing) Then
                _View_Group_UserGroup = MyBase.CreateObjectSet(Of View_Group_UserGroup)("View_Group_UserGroup")
            End If
            Return _View_Group_UserGroup
        End Get
    End Property
    Private _View_Group_UserGroup As System.Data.Entity.Core.Objects.ObjectSet(Of View_Group_UserGroup)

    Public ReadOnly Property View_License() As System.Data.Entity.Core.Objects.ObjectSet(Of View_License)
        Get
            If (_View_License Is Nothing) Then
                _View_License = MyBase.CreateObjectSet(Of View_License)("View_License")
            End If
            Return _View_License
        End Get
    End Property
    Private _View_License As System.Data.Entity.Core.Objects.ObjectSet(Of View_License)

    Public ReadOnly Property View_TableRelation() As System.Data.Entity.Core.Objects.ObjectSet(Of View_TableRelation)
        Get
            If (_View_TableRelation Is Nothing) Then
                _View_TableRelation = MyBase.CreateObjectSet(Of View_TableRelation)("View_TableRelation")
            End If
            Return _View_TableRelation
        End Get
    End Property
    Private _View_TableRelation As System.Data.Entity.Core.Objects.ObjectSet(Of View_TableRelation)

    Public ReadOnly Property AccessLogging() As System.Data.Entity.Core.Objects.ObjectSet(Of AccessLogging)
        Get
            If (_AccessLogging Is Nothing) Then
                _AccessLogging = MyBase.CreateObjectSet(Of AccessLogging)("AccessLogging")
            End If
            Return _AccessLogging
        End Get
    End Property
    Private _AccessLogging As System.Data.Entity.Core.Objects.ObjectSet(Of AccessLogging)

    Public ReadOnly Property ColumnInfo() As System.Data.Entity.Core.Objects.ObjectSet(Of ColumnInfo)
        Get
            If (_ColumnInfo Is Nothing) Then
                _ColumnInfo = MyBase.CreateObjectSet(Of ColumnInfo)("ColumnInfo")
            End If
            Return _ColumnInfo
        End Get
    End Property
    Private _ColumnInfo As System.Data.Entity.Core.Objects.ObjectSet(Of ColumnInfo)

    Public ReadOnly Property CloudPath() As System.Data.Entity.Core.Objects.ObjectSet(Of CloudPath)
        Get
            If (_CloudPath Is Nothing) Then
                _CloudPath = MyBase.CreateObjectSet(Of CloudPath)("CloudPath")
            End If
            Return _CloudPath
        End Get
    End Property
    Private _CloudPath As System.Data.Entity.Core.Objects.ObjectSet(Of CloudPath)

    Public ReadOnly Property TableRelationLink() As System.Data.Entity.Core.Objects.ObjectSet(Of TableRelationLink)
        Get
            If (_TableRelationLink Is Nothing) Then
                _TableRelationLink = MyBase.CreateObjectSet(Of TableRelationLink)("TableRelationLink")
            End If
            Return _TableRelationLink
        End Get
    End Property
    Private _TableRelationLink As System.Data.Entity.Core.Objects.ObjectSet(Of TableRelationLink)

    Public ReadOnly Property GSysVersion() As System.Data.Entity.Core.Objects.ObjectSet(Of GSysVersion)
        Get
            If (_GSysVersion Is Nothing) Then
                _GSysVersion = MyBase.CreateObjectSet(Of GSysVersion)("GSysVersion")
            End If
            Return _GSysVersion
        End Get
    End Property
    Private _GSysVersion As System.Data.Entity.Core.Objects.ObjectSet(Of GSysVersion)

    Public ReadOnly Property View_UserAppData() As System.Data.Entity.Core.Objects.ObjectSet(Of View_UserAppData)
        Get
            If (_View_UserAppData Is Nothing) Then
                _View_UserAppData = MyBase.CreateObjectSet(Of View_UserAppData)("View_UserAppData")
            End If
            Return _View_UserAppData
        End Get
    End Property
    Private _View_UserAppData As System.Data.Entity.Core.Objects.ObjectSet(Of View_UserAppData)

    Public Sub AddToDatabasePath(ByVal databasePath As DatabasePath)
        MyBase.AddObject("DatabasePath", databasePath)
    End Sub

    Public Sub AddToFilePath(ByVal filePath As FilePath)
        MyBase.AddObject("FilePath", filePath)
    End Sub

    Public Sub AddToCynoDorApplication(ByVal cynoDorApplication As CynoDorApplication)
        MyBase.AddObject("CynoDorApplication", cynoDorApplication)
    End Sub

    Public Sub AddToGroup(ByVal group As [Group])
        MyBase.AddObject("Group", group)
    End Sub

    Public Sub AddToTable(ByVal table As [Table])
        MyBase.AddObject("Table", table)
    End Sub

    Public Sub AddToUser(ByVal user As User)
        MyBase.AddObject("User", user)
    End Sub

    Public Sub AddToUserAppData(ByVal userAppData As UserAppData)
        MyBase.AddObject("UserAppData", userAppData)
    End Sub

    Public Sub AddToUserGroup(ByVal userGroup As UserGroup)
        MyBase.AddObject("UserGroup", userGroup)
    End Sub

    Public Sub AddToUserUserGroup(ByVal userUserGroup As UserUserGroup)
        MyBase.AddObject("UserUserGroup", userUserGroup)
    End Sub

    Public Sub AddToGroupMetaData(ByVal groupMetaData As GroupMetaData)
        MyBase.AddObject("GroupMetaData", groupMetaData)
    End Sub

    Public Sub AddToTableMetaData(ByVal tableMetaData As TableMetaData)
        MyBase.AddObject("TableMetaData", tableMetaData)
    End Sub

    Public Sub AddToUserInterface(ByVal userInterface As UserInterface)
        MyBase.AddObject("UserInterface", userInterface)
    End Sub

    Public Sub AddToUserAddressDataConfig(ByVal userAddressDataConfig As UserAddressDataConfig)
        MyBase.AddObject("UserAddressDataConfig", userAddressDataConfig)
    End Sub

    Public Sub AddToGroupMacro(ByVal groupMacro As GroupMacro)
        MyBase.AddObject("GroupMacro", groupMacro)
    End Sub

    Public Sub AddToMacro(ByVal macro As Macro)
        MyBase.AddObject("Macro", macro)
    End Sub

    Public Sub AddToCynoDorMetaData(ByVal cynoDorMetaData As CynoDorMetaData)
        MyBase.AddObject("CynoDorMetaData", cynoDorMetaData)
    End Sub

    Public Sub AddToTableRelation(ByVal tableRelation As TableRelation)
        MyBase.AddObject("TableRelation", tableRelation)
    End Sub

    Public Sub AddToGroupUser(ByVal groupUser As GroupUser)
        MyBase.AddObject("GroupUser", groupUser)
    End Sub

    Public Sub AddToGroupUserGroup(ByVal groupUserGroup As GroupUserGroup)
        MyBase.AddObject("GroupUserGroup", groupUserGroup)
    End Sub

    Public Sub AddToColumnMetaData(ByVal columnMetaData As ColumnMetaData)
        MyBase.AddObject("ColumnMetaData", columnMetaData)
    End Sub

    Public Sub AddToDebug(ByVal debug As Debug)
        MyBase.AddObject("Debug", debug)
    End Sub

    Public Sub AddToInternetCityProjekt(ByVal internetCityProjekt As InternetCityProjekt)
        MyBase.AddObject("InternetCityProjekt", internetCityProjekt)
    End Sub

    Public Sub AddToInternetCityProjektMetaData(ByVal internetCityProjektMetaData As InternetCityProjektMetaData)
        MyBase.AddObject("InternetCityProjektMetaData", internetCityProjektMetaData)
    End Sub

    Public Sub AddToInternetCityProjektGroupMetaData(ByVal internetCityProjektGroupMetaData As InternetCityProjektGroupMetaData)
        MyBase.AddObject("InternetCityProjektGroupMetaData", internetCityProjektGroupMetaData)
    End Sub

    Public Sub AddToInternetCityProjektUser(ByVal internetCityProjektUser As InternetCityProjektUser)
        MyBase.AddObject("InternetCityProjektUser", internetCityProjektUser)
    End Sub

    Public Sub AddToInternetCityProjektUserGroup(ByVal internetCityProjektUserGroup As InternetCityProjektUserGroup)
        MyBase.AddObject("InternetCityProjektUserGroup", internetCityProjektUserGroup)
    End Sub

    Public Sub AddToGroupCollection(ByVal groupCollection As GroupCollection)
        MyBase.AddObject("GroupCollection", groupCollection)
    End Sub

    Public Sub AddToGroupCollectionGroup(ByVal groupCollectionGroup As GroupCollectionGroup)
        MyBase.AddObject("GroupCollectionGroup", groupCollectionGroup)
    End Sub

    Public Sub AddToMacroUser(ByVal macroUser As MacroUser)
        MyBase.AddObject("MacroUser", macroUser)
    End Sub

    Public Sub AddToMacroUserGroup(ByVal macroUserGroup As MacroUserGroup)
        MyBase.AddObject("MacroUserGroup", macroUserGroup)
    End Sub

    Public Sub AddToStaticLabel(ByVal staticLabel As StaticLabel)
        MyBase.AddObject("StaticLabel", staticLabel)
    End Sub

    Public Sub AddToTableStyle(ByVal tableStyle As TableStyle)
        MyBase.AddObject("TableStyle", tableStyle)
    End Sub

    Public Sub AddToLicense(ByVal license As License)
        MyBase.AddObject("License", license)
    End Sub

    Public Sub AddToLicenseLog(ByVal licenseLog As LicenseLog)
        MyBase.AddObject("LicenseLog", licenseLog)
    End Sub

    Public Sub AddToRecycleBinTable(ByVal recycleBinTable As RecycleBinTable)
        MyBase.AddObject("RecycleBinTable", recycleBinTable)
    End Sub

    Public Sub AddToSynchronisation(ByVal synchronisation As Synchronisation)
        MyBase.AddObject("Synchronisation", synchronisation)
    End Sub

    Public Sub AddToGroupFolder(ByVal groupFolder As GroupFolder)
        MyBase.AddObject("GroupFolder", groupFolder)
    End Sub

    Public Sub AddToGroupFolderMetaData(ByVal groupFolderMetaData As GroupFolderMetaData)
        MyBase.AddObject("GroupFolderMetaData", groupFolderMetaData)
    End Sub

    Public Sub AddToUserMetaData(ByVal userMetaData As UserMetaData)
        MyBase.AddObject("UserMetaData", userMetaData)
    End Sub

    Public Sub AddToMetaDataConfig(ByVal metaDataConfig As MetaDataConfig)
        MyBase.AddObject("MetaDataConfig", metaDataConfig)
    End Sub

    Public Sub AddToView_Group_User(ByVal view_Group_User As View_Group_User)
        MyBase.AddObject("View_Group_User", view_Group_User)
    End Sub

    Public Sub AddToView_Group_UserGroup(ByVal view_Group_UserGroup As View_Group_UserGroup)
        MyBase.AddObject("View_Group_UserGroup", view_Group_UserGroup)
    End Sub

    Public Sub AddToView_License(ByVal view_License As View_License)
        MyBase.AddObject("View_License", view_License)
    End Sub

    Public Sub AddToView_TableRelation(ByVal view_TableRelation As View_TableRelation)
        MyBase.AddObject("View_TableRelation", view_TableRelation)
    End Sub

    Public Sub AddToAccessLogging(ByVal accessLogging As AccessLogging)
        MyBase.AddObject("AccessLogging", accessLogging)
    End Sub

    Public Sub AddToColumnInfo(ByVal columnInfo As ColumnInfo)
        MyBase.AddObject("ColumnInfo", columnInfo)
    End Sub

    Public Sub AddToCloudPath(ByVal cloudPath As CloudPath)
        MyBase.AddObject("CloudPath", cloudPath)
    End Sub

    Public Sub AddToTableRelationLink(ByVal tableRelationLink As TableRelationLink)
        MyBase.AddObject("TableRelationLink", tableRelationLink)
    End Sub

    Public Sub AddToGSysVersion(ByVal gSysVersion As GSysVersion)
        MyBase.AddObject("GSysVersion", gSysVersion)
    End Sub

    Public Sub AddToView_UserAppData(ByVal view_UserAppData As View_UserAppData)
        MyBase.AddObject("View_UserAppData", view_UserAppData)
    End Sub

    Public Function GetTableRelation(ByVal tab1 As String, ByVal tab2 As String, ByVal col1 As String, ByVal col2 As String, ByVal relationType As String, ByVal multiJoin As String, ByVal typ2 As String, ByVal linkID As Nullable(Of Integer)) As System.Data.Entity.Core.Objects.ObjectResult(Of TableRelation)
        Dim tab1Parameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (tab1 IsNot Nothing) Then
            tab1Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("tab1", tab1)
        Else
            tab1Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("tab1", GetType(String))
        End If
        Dim tab2Parameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (tab2 IsNot Nothing) Then
            tab2Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("tab2", tab2)
        Else
            tab2Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("tab2", GetType(String))
        End If
        Dim col1Parameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (col1 IsNot Nothing) Then
            col1Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("col1", col1)
        Else
            col1Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("col1", GetType(String))
        End If
        Dim col2Parameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (col2 IsNot Nothing) Then
            col2Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("col2", col2)
        Else
            col2Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("col2", GetType(String))
        End If
        Dim relationTypeParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (relationType IsNot Nothing) Then
            relationTypeParameter = New System.Data.Entity.Core.Objects.ObjectParameter("relationType", relationType)
        Else
            relationTypeParameter = New System.Data.Entity.Core.Objects.ObjectParameter("relationType", GetType(String))
        End If
        Dim multiJoinParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (multiJoin IsNot Nothing) Then
            multiJoinParameter = New System.Data.Entity.Core.Objects.ObjectParameter("multiJoin", multiJoin)
        Else
            multiJoinParameter = New System.Data.Entity.Core.Objects.ObjectParameter("multiJoin", GetType(String))
        End If
        Dim typ2Parameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (typ2 IsNot Nothing) Then
            typ2Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("typ2", typ2)
        Else
            typ2Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("typ2", GetType(String))
        End If
        Dim linkIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (linkID.HasValue) Then
            linkIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("linkID", linkID)
        Else
            linkIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("linkID", GetType(Integer))
        End If
        Return MyBase.ExecuteFunction(Of TableRelation)("GetTableRelation", tab1Parameter, tab2Parameter, col1Parameter, col2Parameter, relationTypeParameter, multiJoinParameter, typ2Parameter, linkIDParameter)
    End Function

    Public Function GetTableRelation(ByVal tab1 As String, ByVal tab2 As String, ByVal col1 As String, ByVal col2 As String, ByVal relationType As String, ByVal multiJoin As String, ByVal typ2 As String, ByVal linkID As Nullable(Of Integer), ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of TableRelation)
        Dim tab1Parameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (tab1 IsNot Nothing) Then
            tab1Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("tab1", tab1)
        Else
            tab1Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("tab1", GetType(String))
        End If
        Dim tab2Parameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (tab2 IsNot Nothing) Then
            tab2Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("tab2", tab2)
        Else
            tab2Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("tab2", GetType(String))
        End If
        Dim col1Parameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (col1 IsNot Nothing) Then
            col1Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("col1", col1)
        Else
            col1Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("col1", GetType(String))
        End If
        Dim col2Parameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (col2 IsNot Nothing) Then
            col2Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("col2", col2)
        Else
            col2Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("col2", GetType(String))
        End If
        Dim relationTypeParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (relationType IsNot Nothing) Then
            relationTypeParameter = New System.Data.Entity.Core.Objects.ObjectParameter("relationType", relationType)
        Else
            relationTypeParameter = New System.Data.Entity.Core.Objects.ObjectParameter("relationType", GetType(String))
        End If
        Dim multiJoinParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (multiJoin IsNot Nothing) Then
            multiJoinParameter = New System.Data.Entity.Core.Objects.ObjectParameter("multiJoin", multiJoin)
        Else
            multiJoinParameter = New System.Data.Entity.Core.Objects.ObjectParameter("multiJoin", GetType(String))
        End If
        Dim typ2Parameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (typ2 IsNot Nothing) Then
            typ2Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("typ2", typ2)
        Else
            typ2Parameter = New System.Data.Entity.Core.Objects.ObjectParameter("typ2", GetType(String))
        End If
        Dim linkIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (linkID.HasValue) Then
            linkIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("linkID", linkID)
        Else
            linkIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("linkID", GetType(Integer))
        End If
        Return MyBase.ExecuteFunction(Of TableRelation)("GetTableRelation", mergeOption, tab1Parameter, tab2Parameter, col1Parameter, col2Parameter, relationTypeParameter, multiJoinParameter, typ2Parameter, linkIDParameter)
    End Function

    Public Function GetGroup(ByVal userID As Nullable(Of Guid)) As System.Data.Entity.Core.Objects.ObjectResult(Of [Group])
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of [Group])("GetGroup", userIDParameter)
    End Function

    Public Function GetGroup(ByVal userID As Nullable(Of Guid), ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of [Group])
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of [Group])("GetGroup", mergeOption, userIDParameter)
    End Function

    Public Function GetGroupUser(ByVal userID As Nullable(Of Guid)) As System.Data.Entity.Core.Objects.ObjectResult(Of GroupUser)
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of GroupUser)("GetGroupUser", userIDParameter)
    End Function

    Public Function GetGroupUser(ByVal userID As Nullable(Of Guid), ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of GroupUser)
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of GroupUser)("GetGroupUser", mergeOption, userIDParameter)
    End Function

    Public Function GetGroupUserGroup(ByVal userGroupID As Nullable(Of Guid)) As System.Data.Entity.Core.Objects.ObjectResult(Of GroupUserGroup)
        Dim userGroupIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userGroupID.HasValue) Then
            userGroupIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userGroupID", userGroupID)
        Else
            userGroupIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userGroupID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of GroupUserGroup)("GetGroupUserGroup", userGroupIDParameter)
    End Function

    Public Function GetGroupUserGroup(ByVal userGroupID As Nullable(Of Guid), ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of GroupUserGroup)
        Dim userGroupIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userGroupID.HasValue) Then
            userGroupIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userGroupID", userGroupID)
        Else
            userGroupIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userGroupID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of GroupUserGroup)("GetGroupUserGroup", mergeOption, userGroupIDParameter)
    End Function

    Public Function GetUserAccessRights(ByVal userID As Nullable(Of Guid), ByVal cynodorAppName As String, ByVal accessRights As System.Data.Entity.Core.Objects.ObjectParameter) As System.Data.Entity.Core.Objects.ObjectResult(Of Nullable(Of Short))
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Dim cynodorAppNameParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (cynodorAppName IsNot Nothing) Then
            cynodorAppNameParameter = New System.Data.Entity.Core.Objects.ObjectParameter("cynodorAppName", cynodorAppName)
        Else
            cynodorAppNameParameter = New System.Data.Entity.Core.Objects.ObjectParameter("cynodorAppName", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of Nullable(Of Short))("GetUserAccessRights", userIDParameter, cynodorAppNameParameter, accessRights)
    End Function

    Public Function GetInverseGroupUserGroups(ByVal grpID As Nullable(Of Guid)) As System.Data.Entity.Core.Objects.ObjectResult(Of UserGroup)
        Dim grpIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (grpID.HasValue) Then
            grpIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("grpID", grpID)
        Else
            grpIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("grpID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of UserGroup)("GetInverseGroupUserGroups", grpIDParameter)
    End Function

    Public Function GetInverseGroupUserGroups(ByVal grpID As Nullable(Of Guid), ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of UserGroup)
        Dim grpIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (grpID.HasValue) Then
            grpIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("grpID", grpID)
        Else
            grpIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("grpID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of UserGroup)("GetInverseGroupUserGroups", mergeOption, grpIDParameter)
    End Function

    Public Function GetInverseGroupUsers(ByVal grpID As Nullable(Of Guid)) As System.Data.Entity.Core.Objects.ObjectResult(Of User)
        Dim grpIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (grpID.HasValue) Then
            grpIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("grpID", grpID)
        Else
            grpIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("grpID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of User)("GetInverseGroupUsers", grpIDParameter)
    End Function

    Public Function GetInverseGroupUsers(ByVal grpID As Nullable(Of Guid), ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of User)
        Dim grpIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (grpID.HasValue) Then
            grpIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("grpID", grpID)
        Else
            grpIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("grpID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of User)("GetInverseGroupUsers", mergeOption, grpIDParameter)
    End Function

    Public Function GetInverseGroupsFromUserGroup(ByVal usergroupID As Nullable(Of Guid)) As System.Data.Entity.Core.Objects.ObjectResult(Of [Group])
        Dim usergroupIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (usergroupID.HasValue) Then
            usergroupIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("usergroupID", usergroupID)
        Else
            usergroupIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("usergroupID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of [Group])("GetInverseGroupsFromUserGroup", usergroupIDParameter)
    End Function

    Public Function GetInverseGroupsFromUserGroup(ByVal usergroupID As Nullable(Of Guid), ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of [Group])
        Dim usergroupIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (usergroupID.HasValue) Then
            usergroupIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("usergroupID", usergroupID)
        Else
            usergroupIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("usergroupID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of [Group])("GetInverseGroupsFromUserGroup", mergeOption, usergroupIDParameter)
    End Function

    Public Function GetInverseGroupsFromUser(ByVal userID As Nullable(Of Guid)) As System.Data.Entity.Core.Objects.ObjectResult(Of [Group])
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of [Group])("GetInverseGroupsFromUser", userIDParameter)
    End Function

    Public Function GetInverseGroupsFromUser(ByVal userID As Nullable(Of Guid), ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of [Group])
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of [Group])("GetInverseGroupsFromUser", mergeOption, userIDParameter)
    End Function

    Public Function GetGroupUserGroup2(ByVal userID As Nullable(Of Guid)) As System.Data.Entity.Core.Objects.ObjectResult(Of GroupUserGroup)
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of GroupUserGroup)("GetGroupUserGroup2", userIDParameter)
    End Function

    Public Function GetGroupUserGroup2(ByVal userID As Nullable(Of Guid), ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of GroupUserGroup)
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of GroupUserGroup)("GetGroupUserGroup2", mergeOption, userIDParameter)
    End Function

    Public Function GetInverseMacroUsers(ByVal macID As Nullable(Of Guid)) As System.Data.Entity.Core.Objects.ObjectResult(Of User)
        Dim macIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (macID.HasValue) Then
            macIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("macID", macID)
        Else
            macIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("macID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of User)("GetInverseMacroUsers", macIDParameter)
    End Function

    Public Function GetInverseMacroUsers(ByVal macID As Nullable(Of Guid), ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of User)
        Dim macIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (macID.HasValue) Then
            macIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("macID", macID)
        Else
            macIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("macID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of User)("GetInverseMacroUsers", mergeOption, macIDParameter)
    End Function

    Public Function GetInverseMacroUserGroups(ByVal macroID As Nullable(Of Guid)) As System.Data.Entity.Core.Objects.ObjectResult(Of UserGroup)
        Dim macroIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (macroID.HasValue) Then
            macroIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("macroID", macroID)
        Else
            macroIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("macroID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of UserGroup)("GetInverseMacroUserGroups", macroIDParameter)
    End Function

    Public Function GetInverseMacroUserGroups(ByVal macroID As Nullable(Of Guid), ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of UserGroup)
        Dim macroIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (macroID.HasValue) Then
            macroIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("macroID", macroID)
        Else
            macroIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("macroID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of UserGroup)("GetInverseMacroUserGroups", mergeOption, macroIDParameter)
    End Function

    Public Function GetGroupMacro(ByVal groupID As Nullable(Of Guid), ByVal userID As Nullable(Of Guid)) As System.Data.Entity.Core.Objects.ObjectResult(Of Macro)
        Dim groupIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupID.HasValue) Then
            groupIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupID", groupID)
        Else
            groupIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupID", GetType(Guid))
        End If
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of Macro)("GetGroupMacro", groupIDParameter, userIDParameter)
    End Function

    Public Function GetGroupMacro(ByVal groupID As Nullable(Of Guid), ByVal userID As Nullable(Of Guid), ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of Macro)
        Dim groupIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupID.HasValue) Then
            groupIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupID", groupID)
        Else
            groupIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupID", GetType(Guid))
        End If
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Return MyBase.ExecuteFunction(Of Macro)("GetGroupMacro", mergeOption, groupIDParameter, userIDParameter)
    End Function

    Public Function GetTableRelationsOfGroups(ByVal groupIDs As String) As System.Data.Entity.Core.Objects.ObjectResult(Of TableRelation)
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of TableRelation)("GetTableRelationsOfGroups", groupIDsParameter)
    End Function

    Public Function GetTableRelationsOfGroups(ByVal groupIDs As String, ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of TableRelation)
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of TableRelation)("GetTableRelationsOfGroups", mergeOption, groupIDsParameter)
    End Function

    Public Function GetTablesOfGroups(ByVal groupIDs As String) As System.Data.Entity.Core.Objects.ObjectResult(Of [Table])
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of [Table])("GetTablesOfGroups", groupIDsParameter)
    End Function

    Public Function GetTablesOfGroups(ByVal groupIDs As String, ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of [Table])
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of [Table])("GetTablesOfGroups", mergeOption, groupIDsParameter)
    End Function

    Public Function GetUserMacros(ByVal userID As Nullable(Of Guid), ByVal groupIDs As String) As System.Data.Entity.Core.Objects.ObjectResult(Of Macro)
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of Macro)("GetUserMacros", userIDParameter, groupIDsParameter)
    End Function

    Public Function GetUserMacros(ByVal userID As Nullable(Of Guid), ByVal groupIDs As String, ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of Macro)
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of Macro)("GetUserMacros", mergeOption, userIDParameter, groupIDsParameter)
    End Function

    Public Function GetUserMultiEditorMacros(ByVal userID As Nullable(Of Guid), ByVal groupIDs As String) As System.Data.Entity.Core.Objects.ObjectResult(Of Macro)
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of Macro)("GetUserMultiEditorMacros", userIDParameter, groupIDsParameter)
    End Function

    Public Function GetUserMultiEditorMacros(ByVal userID As Nullable(Of Guid), ByVal groupIDs As String, ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of Macro)
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of Macro)("GetUserMultiEditorMacros", mergeOption, userIDParameter, groupIDsParameter)
    End Function

    Public Function GetUserMacrosWithTableRelations(ByVal userID As Nullable(Of Guid), ByVal groupIDs As String) As System.Data.Entity.Core.Objects.ObjectResult(Of Macro)
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of Macro)("GetUserMacrosWithTableRelations", userIDParameter, groupIDsParameter)
    End Function

    Public Function GetUserMacrosWithTableRelations(ByVal userID As Nullable(Of Guid), ByVal groupIDs As String, ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of Macro)
        Dim userIDParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (userID.HasValue) Then
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", userID)
        Else
            userIDParameter = New System.Data.Entity.Core.Objects.ObjectParameter("userID", GetType(Guid))
        End If
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of Macro)("GetUserMacrosWithTableRelations", mergeOption, userIDParameter, groupIDsParameter)
    End Function

    Public Function GetGroupsMacros(ByVal groupIDs As String) As System.Data.Entity.Core.Objects.ObjectResult(Of Macro)
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of Macro)("GetGroupsMacros", groupIDsParameter)
    End Function

    Public Function GetGroupsMacros(ByVal groupIDs As String, ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of Macro)
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of Macro)("GetGroupsMacros", mergeOption, groupIDsParameter)
    End Function

    Public Function GetGroupsMacrosWithTableRelations(ByVal groupIDs As String) As System.Data.Entity.Core.Objects.ObjectResult(Of Macro)
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of Macro)("GetGroupsMacrosWithTableRelations", groupIDsParameter)
    End Function

    Public Function GetGroupsMacrosWithTableRelations(ByVal groupIDs As String, ByVal mergeOption As System.Data.Entity.Core.Objects.MergeOption) As System.Data.Entity.Core.Objects.ObjectResult(Of Macro)
        Dim groupIDsParameter As System.Data.Entity.Core.Objects.ObjectParameter
        If (groupIDs IsNot Nothing) Then
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", groupIDs)
        Else
            groupIDsParameter = New System.Data.Entity.Core.Objects.ObjectParameter("groupIDs", GetType(String))
        End If
        Return MyBase.ExecuteFunction(Of Macro)("GetGroupsMacrosWithTableRelations", mergeOption, groupIDsParameter)
    End Function

End Class
