Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="InternetCityProjektUserGroup"), Serializable(), DataContractAttribute(IsReference:=True)> _
Public Class InternetCityProjektUserGroup
    Inherits EntityObject
    #Region "Factory-Methode"

    '''<summary>
    '''Create a new InternetCityProjektUserGroup object.
    '''</summary>
    '''<param name="internetCityProjektUserGroupID">Initial value of the InternetCityProjektUserGroupID property.</param>
    '''<param name="userStats">Initial value of the UserStats property.</param>
    Public Shared Function CreateInternetCityProjektUserGroup(ByVal internetCityProjektUserGroupID As Global.System.Guid, ByVal userStats As Integer) As InternetCityProjektUserGroup
        Dim newInternetCityProjektUserGroup As New InternetCityProjektUserGroup()
        newInternetCityProjektUserGroup.InternetCityProjektUserGroupID = internetCityProjektUserGroupID
        newInternetCityProjektUserGroup.UserStats = userStats
        Return newInternetCityProjektUserGroup
    End Function

    #End Region
    #Region "Primitive Properties"

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False), DataMemberAttribute()> _
    Public Property InternetCityProjektUserGroupID() As Global.System.Guid
        Get
            Return Me._InternetCityProjektUserGroupID
        End Get
        Set
            If (Me._InternetCityProjektUserGroupID <> value) Then
                Me.ReportPropertyChanging("InternetCityProjektUserGroupID")
                Me._InternetCityProjektUserGroupID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("InternetCityProjektUserGroupID")
            End If
        End Set
    End Property
    Private _InternetCityProjektUserGroupID As Global.System.Guid

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False), DataMemberAttribute()> _
    Public Property UserStats() As Integer
        Get
            Return Me._UserStats
        End Get
        Set
            Me.ReportPropertyChanging("UserStats")
            Me._UserStats = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("UserStats")
        End Set
    End Property
    Private _UserStats As Integer

    #End Region
    #Region "Navigation Properties"

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektUserGroup_InternetCityProjekt", "InternetCityProjekt")> _
    Public Property InternetCityProjekt() As InternetCityProjekt
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektUserGroup_InternetCityProjekt", "InternetCityProjekt").Value
        End Get
        Set
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektUserGroup_InternetCityProjekt", "InternetCityProjekt").Value = value
        End Set
    End Property

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <BrowsableAttribute(False), DataMemberAttribute()> _
    Public Property InternetCityProjektReference() As EntityReference(Of InternetCityProjekt)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektUserGroup_InternetCityProjekt", "InternetCityProjekt")
        End Get
        Set
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of InternetCityProjekt)("CynoDor_ProjektManagement.FK_InternetCityProjektUserGroup_InternetCityProjekt", "InternetCityProjekt", value)
            End If
        End Set
    End Property

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektUserGroup_UserGroup2", "UserGroup")> _
    Public Property UserGroup() As UserGroup
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_InternetCityProjektUserGroup_UserGroup2", "UserGroup").Value
        End Get
        Set
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_InternetCityProjektUserGroup_UserGroup2", "UserGroup").Value = value
        End Set
    End Property

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <BrowsableAttribute(False), DataMemberAttribute()> _
    Public Property UserGroupReference() As EntityReference(Of UserGroup)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_InternetCityProjektUserGroup_UserGroup2", "UserGroup")
        End Get
        Set
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_InternetCityProjektUserGroup_UserGroup2", "UserGroup", value)
            End If
        End Set
    End Property

    #End Region
End Class

<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="License"), Serializable(), DataContractAttribute(IsReference:=True)> _
Public Class License
    Inherits EntityObject
    #Region "Factory-Methode"

    '''<summary>
    '''Create a new License object.
    '''</summary>
    '''<param name="licenseID">Initial value of the LicenseID property.</param>
    '''<param name="code">Initial value of the Code property.</param>
    Public Shared Function CreateLicense(ByVal licenseID As Global.System.Guid, ByVal code As Global.System.String) As License
        Dim newLicense As New License()
        newLicense.LicenseID = licenseID
        newLicense.Code = code
        Return newLicense
    End Function

    #End Region
    #Region "Primitive Properties"

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False), DataMemberAttribute()> _
    Public Property LicenseID() As Global.System.Guid
        Get
            Return Me._LicenseID
        End Get
        Set
            If (Me._LicenseID <> value) Then
                Me.ReportPropertyChanging("LicenseID")
                Me._LicenseID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("LicenseID")
            End If
        End Set
    End Property
    Private _LicenseID As Global.System.Guid

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False), DataMemberAttribute()> _
    Public Property Code() As Global.System.String
        Get
            Return Me._Code
        End Get
        Set
            Me.ReportPropertyChanging("Code")
            Me._Code = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Code")
        End Set
    End Property
    Private _Code As Global.System.String

    #End Region
    #Region "Navigation Properties"

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_LicenseLog_License", "LicenseLog")> _
    Public Property LicenseLog() As EntityCollection(Of LicenseLog)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of LicenseLog)("CynoDor_ProjektManagement.FK_LicenseLog_License", "LicenseLog")
        End Get
        Set
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of LicenseLog)("CynoDor_ProjektManagement.FK_LicenseLog_License", "LicenseLog", value)
            End If
        End Set
    End Property

    #End Region
End Class

<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="LicenseLog"), Serializable(), DataContractAttribute(IsReference:=True)> _
Public Class LicenseLog
    Inherits EntityObject
    #Region "Factory-Methode"

    '''<summary>
    '''Create a new LicenseLog object.
    '''</summary>
    '''<param name="licenseLogID">Initial value of the LicenseLogID property.</param>
    '''<param name="computerName">Initial value of the ComputerName property.</param>
    '''<param name="fileName">Initial value of the FileName property.</param>
    Public Shared Function CreateLicenseLog(ByVal licenseLogID As Global.System.Guid, ByVal computerName As Global.System.String, ByVal fileName As Global.System.String) As LicenseLog
        Dim newLicenseLog As New LicenseLog()
        newLicenseLog.LicenseLogID = licenseLogID
        newLicenseLog.ComputerName = computerName
        newLicenseLog.FileName = fileName
        Return newLicenseLog
    End Function

    #End Region
    #Region "Primitive Properties"

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False), DataMemberAttribute()> _
    Public Property LicenseLogID() As Global.System.Guid
        Get
            Return Me._LicenseLogID
        End Get
        Set
            If (Me._LicenseLogID <> value) Then
                Me.ReportPropertyChanging("LicenseLogID")
                Me._LicenseLogID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("LicenseLogID")
            End If
        End Set
    End Property
    Private _LicenseLogID As Global.System.Guid

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False), DataMemberAttribute()> _
    Public Property ComputerName() As Global.System.String
        Get
            Return Me._ComputerName
        End Get
        Set
            Me.ReportPropertyChanging("ComputerName")
            Me._ComputerName = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("ComputerName")
        End Set
    End Property
    Private _ComputerName As Global.System.String

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False), DataMemberAttribute()> _
    Public Property FileName() As Global.System.String
        Get
            Return Me._FileName
        End Get
        Set
            Me.ReportPropertyChanging("FileName")
            Me._FileName = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("FileName")
        End Set
    End Property
    Private _FileName As Global.System.String

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()> _
    Public Property LicenseType() As Global.System.Nullable(Of Integer)
        Get
            Return Me._LicenseType
        End Get
        Set
            Me.ReportPropertyChanging("LicenseType")
            Me._LicenseType = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("LicenseType")
        End Set
    End Property
    Private _LicenseType As Global.System.Nullable(Of Integer)

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()> _
    Public Property TimeStamp() As Global.System.Nullable(Of Date)
        Get
            Return Me._TimeStamp
        End Get
        Set
            Me.ReportPropertyChanging("TimeStamp")
            Me._TimeStamp = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("TimeStamp")
        End Set
    End Property
    Private _TimeStamp As Global.System.Nullable(Of Date)

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()> _
    Public Property LicenseTypeUsed() As Global.System.Nullable(Of Integer)
        Get
            Return Me._LicenseTypeUsed
        End Get
        Set
            Me.ReportPropertyChanging("LicenseTypeUsed")
            Me._LicenseTypeUsed = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("LicenseTypeUsed")
        End Set
    End Property
    Private _LicenseTypeUsed As Global.System.Nullable(Of Integer)

    #End Region
    #Region "Navigation Properties"

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_LicenseLog_License", "License")> _
    Public Property License() As License
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of License)("CynoDor_ProjektManagement.FK_LicenseLog_License", "License").Value
        End Get
        Set
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of License)("CynoDor_ProjektManagement.FK_LicenseLog_License", "License").Value = value
        End Set
    End Property

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <BrowsableAttribute(False), DataMemberAttribute()> _
    Public Property LicenseReference() As EntityReference(Of License)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of License)("CynoDor_ProjektManagement.FK_LicenseLog_License", "License")
        End Get
        Set
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of License)("CynoDor_ProjektManagement.FK_LicenseLog_License", "License", value)
            End If
        End Set
    End Property

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_LicenseLog_User", "User")> _
    Public Property User() As User
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_LicenseLog_User", "User").Value
        End Get
        Set
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_LicenseLog_User", "User").Value = value
        End Set
    End Property

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <BrowsableAttribute(False), DataMemberAttribute()> _
    Public Property UserReference() As EntityReference(Of User)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_LicenseLog_User", "User")
        End Get
        Set
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of User)("CynoDor_ProjektManagement.FK_LicenseLog_User", "User", value)
            End If
        End Set
    End Property

    #End Region
End Class

<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="MacroUser"), Serializable(), DataContractAttribute(IsReference:=True)> _
Public Class MacroUser
    Inherits EntityObject
    #Region "Factory-Methode"

    '''<summary>
    '''Create a new MacroUser object.
    '''</summary>
    '''<param name="macroUserID">Initial value of the MacroUserID property.</param>
    Public Shared Function CreateMacroUser(ByVal macroUserID As Global.System.Guid) As MacroUser
        Dim newMacroUser As New MacroUser()
        newMacroUser.MacroUserID = macroUserID
        Return newMacroUser
    End Function

    #End Region
    #Region "Primitive Properties"

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False), DataMemberAttribute()> _
    Public Property MacroUserID() As Global.System.Guid
        Get
            Return Me._MacroUserID
        End Get
        Set
            If (Me._MacroUserID <> value) Then
                Me.ReportPropertyChanging("MacroUserID")
                Me._MacroUserID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("MacroUserID")
            End If
        End Set
    End Property
    Private _MacroUserID As Global.System.Guid

    #End Region
    #Region "Navigation Properties"

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_MacroUser_Macro", "Macro")> _
    Public Property Macro() As Macro
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Macro)("CynoDor_ProjektManagement.FK_MacroUser_Macro", "Macro").Value
        End Get
        Set
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Macro)("CynoDor_ProjektManagement.FK_MacroUser_Macro", "Macro").Value = value
        End Set
    End Property

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <BrowsableAttribute(False), DataMemberAttribute()> _
    Public Property MacroReference() As EntityReference(Of Macro)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Macro)("CynoDor_ProjektManagement.FK_MacroUser_Macro", "Macro")
        End Get
        Set
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Macro)("CynoDor_ProjektManagement.FK_MacroUser_Macro", "Macro", value)
            End If
        End Set
    End Property

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_MacroUser_User", "User")> _
    Public Property User() As User
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_MacroUser_User", "User").Value
        End Get
        Set
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_MacroUser_User", "User").Value = value
        End Set
    End Property

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <BrowsableAttribute(False), DataMemberAttribute()> _
    Public Property UserReference() As EntityReference(Of User)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of User)("CynoDor_ProjektManagement.FK_MacroUser_User", "User")
        End Get
        Set
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of User)("CynoDor_ProjektManagement.FK_MacroUser_User", "User", value)
            End If
        End Set
    End Property

    #End Region
End Class

<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="MacroUserGroup"), Serializable(), DataContractAttribute(IsReference:=True)> _
Public Class MacroUserGroup
    Inherits EntityObject
    #Region "Factory-Methode"

    '''<summary>
    '''Create a new MacroUserGroup object.
    '''</summary>
    '''<param name="macroUserGroupID">Initial value of the MacroUserGroupID property.</param>
    Public Shared Function CreateMacroUserGroup(ByVal macroUserGroupID As Global.System.Guid) As MacroUserGroup
        Dim newMacroUserGroup As New MacroUserGroup()
        newMacroUserGroup.MacroUserGroupID = macroUserGroupID
        Return newMacroUserGroup
    End Function

    #End Region
    #Region "Primitive Properties"

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False), DataMemberAttribute()> _
    Public Property MacroUserGroupID() As Global.System.Guid
        Get
            Return Me._MacroUserGroupID
        End Get
        Set
            If (Me._MacroUserGroupID <> value) Then
                Me.ReportPropertyChanging("MacroUserGroupID")
                Me._MacroUserGroupID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("MacroUserGroupID")
            End If
        End Set
    End Property
    Private _MacroUserGroupID As Global.System.Guid

    #End Region
    #Region "Navigation Properties"

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_MacroUserGroup_Macro", "Macro")> _
    Public Property Macro() As Macro
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Macro)("CynoDor_ProjektManagement.FK_MacroUserGroup_Macro", "Macro").Value
        End Get
        Set
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Macro)("CynoDor_ProjektManagement.FK_MacroUserGroup_Macro", "Macro").Value = value
        End Set
    End Property

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <BrowsableAttribute(False), DataMemberAttribute()> _
    Public Property MacroReference() As EntityReference(Of Macro)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Macro)("CynoDor_ProjektManagement.FK_MacroUserGroup_Macro", "Macro")
        End Get
        Set
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Macro)("CynoDor_ProjektManagement.FK_MacroUserGroup_Macro", "Macro", value)
            End If
        End Set
    End Property

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <XmlIgnoreAttribute(), SoapIgnoreAttribute(), DataMemberAttribute(), EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_MacroUserGroup_UserGroup", "UserGroup")> _
    Public Property UserGroup() As UserGroup
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_MacroUserGroup_UserGroup", "UserGroup").Value
        End Get
        Set
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_MacroUserGroup_UserGroup", "UserGroup").Value = value
        End Set
    End Property

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <BrowsableAttribute(False), DataMemberAttribute()> _
    Public Property UserGroupReference() As EntityReference(Of UserGroup)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_MacroUserGroup_UserGroup", "UserGroup")
        End Get
        Set
            If (Not value Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of UserGroup)("CynoDor_ProjektManagement.FK_MacroUserGroup_UserGroup", "UserGroup", value)
            End If
        End Set
    End Property

    #End Region
End Class

<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="RecycleBinTable"), Serializable(), DataContractAttribute(IsReference:=True)> _
Public Class RecycleBinTable
    Inherits EntityObject
    #Region "Factory-Methode"

    '''<summary>
    '''Create a new RecycleBinTable object.
    '''</summary>
    '''<param name="recycleBinTableID">Initial value of the RecycleBinTableID property.</param>
    '''<param name="name">Initial value of the Name property.</param>
    '''<param name="columnInfo">Initial value of the ColumnInfo property.</param>
    Public Shared Function CreateRecycleBinTable(ByVal recycleBinTableID As Global.System.Guid, ByVal name As Global.System.String, ByVal columnInfo As Global.System.String) As RecycleBinTable
        Dim newRecycleBinTable As New RecycleBinTable()
        newRecycleBinTable.RecycleBinTableID = recycleBinTableID
        newRecycleBinTable.Name = name
        newRecycleBinTable.ColumnInfo = columnInfo
        Return newRecycleBinTable
    End Function

    #End Region
    #Region "Primitive Properties"

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False), DataMemberAttribute()> _
    Public Property RecycleBinTableID() As Global.System.Guid
        Get
            Return Me._RecycleBinTableID
        End Get
        Set
            If (Me._RecycleBinTableID <> value) Then
                Me.ReportPropertyChanging("RecycleBinTableID")
                Me._RecycleBinTableID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("RecycleBinTableID")
            End If
        End Set
    End Property
    Private _RecycleBinTableID As Global.System.Guid

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False), DataMemberAttribute()> _
    Public Property Name() As Global.System.String
        Get
            Return Me._Name
        End Get
        Set
            Me.ReportPropertyChanging("Name")
            Me._Name = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property
    Private _Name As Global.System.String

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False), DataMemberAttribute()> _
    Public Property ColumnInfo() As Global.System.String
        Get
            Return Me._ColumnInfo
        End Get
        Set
            Me.ReportPropertyChanging("ColumnInfo")
            Me._ColumnInfo = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("ColumnInfo")
        End Set
    End Property
    Private _ColumnInfo As Global.System.String

    '''<summary>
    '''No Metadata Documentation available.
    '''</summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True), DataMemberAttribute()> _
    Public Property MetaData() As Global.System.String
        Get
            Return Me._MetaData
        End Get
        Set
            Me.ReportPropertyChanging("MetaData")
            Me._MetaData = StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("MetaData")
        End Set
    End Property
    Private _MetaData As Global.System.String

    #End Region
End Class
