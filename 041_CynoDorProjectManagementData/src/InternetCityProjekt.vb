' Defines the project entity of the model. It has a Guid key, a required Print flag, and nullable
' text settings for name, export folder, print header, footer and logo, and three logo positions.
' Scalar properties keep their values in private fields, and every write is wrapped in a
' changing/changed report to the EntityObject base. Navigation collections hold no state of their
' own; each is reached through the RelationshipManager by relationship name and role. The
' metadata, group metadata and user classes below point back to the project through those same
' relationship names, which is how EF keeps both ends of each link consistent.
Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

''' <summary>
''' Entity of the CynoDor_ProjektManagement model. The EF change tracker only learns of edits
''' through the setters below, which report each change, so always assign through the properties
''' and never through the private fields. DataContract with IsReference keeps object identity,
''' so the cycle from child entities back to this project is written once rather than recursing.
''' </summary>
<Serializable()>
<EdmEntityTypeAttribute(NamespaceName:="CynoDor_ProjektManagement", Name:="InternetCityProjekt")>
<DataContract(IsReference:=True)>
Public Class InternetCityProjekt
    Inherits EntityObject

    #Region "Factorymethode"
    ''' <summary>
    ''' Erstellen eines neuen InternetCityProjekt-Objekts.
    ''' </summary>
    ''' <param name="internetCityProjektID">Anfänglicher Wert der Eigenschaft "InternetCityProjektID".</param>
    ''' <param name="print">Anfänglicher Wert der Eigenschaft "Print".</param>
    Public Shared Function CreateInternetCityProjekt(internetCityProjektID As Global.System.Guid, print As Boolean) As InternetCityProjekt
        ' Only the key and the non-nullable Print flag are set here; every string setting starts
        ' as Nothing, which its column allows. The values go through the setters rather than the
        ' fields, so they pass the same validation and change reporting as any later edit.
        Dim newProjekt As InternetCityProjekt = New InternetCityProjekt()
        newProjekt.InternetCityProjektID = internetCityProjektID
        newProjekt.Print = print
        Return newProjekt
    End Function
    #End Region
    #Region "Einfache Eigenschaften"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property InternetCityProjektID() As Guid
        Get
            Return Me._InternetCityProjektID
        End Get
        Set(ByVal value As Guid)
            ' Only a different Guid is reported; assigning the current key again does nothing.
            ' This guard matters because EF refuses a key change on an entity it tracks as
            ' unchanged or modified. For an attached project with key g, setting g again returns
            ' silently, while setting another Guid h throws from ReportPropertyChanging before the
            ' field is touched.
            If Me._InternetCityProjektID <> value Then
                Me.ReportPropertyChanging("InternetCityProjektID")
                ' For a Guid, SetValidValue has nothing to reject and returns the value as given.
                ' Keeping the call gives every setter the same report, validate, store and report
                ' order.
                Me._InternetCityProjektID = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("InternetCityProjektID")
            End If
        End Set
    End Property
    Private _InternetCityProjektID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            ' This setter has no equality guard, unlike the key setter. Every assignment is
            ' reported to the change tracker and raises property-change events, even when it
            ' repeats the current string.
            Me.ReportPropertyChanging("Name")
            ' The True argument lets Nothing through, matching the nullable column. Any other
            ' string, including one that is not a valid name, is stored as given.
            Me._Name = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property
    Private _Name As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property ExportFolder() As String
        Get
            Return Me._ExportFolder
        End Get
        Set(ByVal value As String)
            ' Same nullable-string pattern as Name. The folder text is stored without any check
            ' that the path exists or is well formed.
            Me.ReportPropertyChanging("ExportFolder")
            Me._ExportFolder = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("ExportFolder")
        End Set
    End Property
    Private _ExportFolder As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Print() As Boolean
        Get
            Return Me._Print
        End Get
        Set(ByVal value As Boolean)
            ' As a non-nullable Boolean, Print cannot receive Nothing, so SetValidValue never
            ' rejects it. A new instance reads False until the factory or a caller assigns a
            ' value.
            Me.ReportPropertyChanging("Print")
            Me._Print = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Print")
        End Set
    End Property
    Private _Print As Boolean

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property PrintHeader() As String
        Get
            Return Me._PrintHeader
        End Get
        Set(ByVal value As String)
            ' PrintHeader, PrintFooter and PrintLogo share one pattern. Each assignment is
            ' reported, and any string or Nothing is accepted.
            Me.ReportPropertyChanging("PrintHeader")
            Me._PrintHeader = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("PrintHeader")
        End Set
    End Property
    Private _PrintHeader As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property PrintFooter() As String
        Get
            Return Me._PrintFooter
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("PrintFooter")
            Me._PrintFooter = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("PrintFooter")
        End Set
    End Property
    Private _PrintFooter As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property PrintLogo() As String
        Get
            Return Me._PrintLogo
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("PrintLogo")
            Me._PrintLogo = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("PrintLogo")
        End Set
    End Property
    Private _PrintLogo As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property LogoLeft() As String
        Get
            Return Me._LogoLeft
        End Get
        Set(ByVal value As String)
            ' The three logo positions are independent nullable strings. Nothing here requires any
            ' of them, or only one of them, to be filled.
            Me.ReportPropertyChanging("LogoLeft")
            Me._LogoLeft = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("LogoLeft")
        End Set
    End Property
    Private _LogoLeft As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property LogoCenter() As String
        Get
            Return Me._LogoCenter
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("LogoCenter")
            Me._LogoCenter = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("LogoCenter")
        End Set
    End Property
    Private _LogoCenter As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=True)>
    <DataMemberAttribute()>
    Public Property LogoRight() As String
        Get
            Return Me._LogoRight
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("LogoRight")
            Me._LogoRight = Global.System.Data.Entity.Core.Objects.DataClasses.StructuralObject.SetValidValue(value, True)
            Me.ReportPropertyChanged("LogoRight")
        End Set
    End Property
    Private _LogoRight As String

    #End Region
    #Region "Zuordnungseigenschaften"

    ''' <summary>
    ''' XmlIgnore and SoapIgnore keep the collection out of XML and SOAP serialization. DataMember
    ''' keeps it in DataContract serialization, where IsReference on this class and on the child
    ''' writes the child's back-reference to the project once.
    ''' </summary>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektMetaData_InternetCityProjekt", "InternetCityProjektMetaData")>
    Public Property InternetCityProjektMetaData() As EntityCollection(Of InternetCityProjektMetaData)
        Get
            ' No field backs the collection; the RelationshipManager creates or returns the
            ' EntityCollection registered for this relationship and role. The relationship name
            ' must match the one used by InternetCityProjektMetaData.InternetCityProjekt. Because
            ' the names match, adding an item here sets that item's project, and setting the
            ' item's project adds it here.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of InternetCityProjektMetaData)("CynoDor_ProjektManagement.FK_InternetCityProjektMetaData_InternetCityProjekt", "InternetCityProjektMetaData")
        End Get
        Set(ByVal Value As EntityCollection(Of InternetCityProjektMetaData))
            ' Nothing is ignored rather than clearing the relationship, so assigning Nothing
            ' leaves the current collection in place. A non-null collection is adopted through
            ' InitializeRelatedCollection, which is how a deserializer restores this DataMember.
            If (Not (Value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of InternetCityProjektMetaData)("CynoDor_ProjektManagement.FK_InternetCityProjektMetaData_InternetCityProjekt", "InternetCityProjektMetaData", Value)
            End If
        End Set
    End Property

    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektGroupMetaData_InternetCityProjekt", "InternetCityProjektGroupMetaData")>
    Public Property InternetCityProjektGroupMetaData() As EntityCollection(Of InternetCityProjektGroupMetaData)
        Get
            ' This collection pairs with InternetCityProjektGroupMetaData.InternetCityProjekt
            ' through the shared relationship name. Renaming the string on one side only would
            ' break the fix-up between the two ends.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of InternetCityProjektGroupMetaData)("CynoDor_ProjektManagement.FK_InternetCityProjektGroupMetaData_InternetCityProjekt", "InternetCityProjektGroupMetaData")
        End Get
        Set(ByVal Value As EntityCollection(Of InternetCityProjektGroupMetaData))
            If (Not (Value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of InternetCityProjektGroupMetaData)("CynoDor_ProjektManagement.FK_InternetCityProjektGroupMetaData_InternetCityProjekt", "InternetCityProjektGroupMetaData", Value)
            End If
        End Set
    End Property

    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektUser_InternetCityProjekt", "InternetCityProjektUser")>
    Public Property InternetCityProjektUser() As EntityCollection(Of InternetCityProjektUser)
        Get
            ' This collection pairs with InternetCityProjektUser.InternetCityProjekt. Each item is
            ' a link row that also carries a User and a status, so removing an item here detaches
            ' that row from the project.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of InternetCityProjektUser)("CynoDor_ProjektManagement.FK_InternetCityProjektUser_InternetCityProjekt", "InternetCityProjektUser")
        End Get
        Set(ByVal Value As EntityCollection(Of InternetCityProjektUser))
            If (Not (Value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of InternetCityProjektUser)("CynoDor_ProjektManagement.FK_InternetCityProjektUser_InternetCityProjekt", "InternetCityProjektUser", Value)
            End If
        End Set
    End Property

    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    <EdmRelationshipNavigationPropertyAttribute("CynoDor_ProjektManagement", "FK_InternetCityProjektUserGroup_InternetCityProjekt", "InternetCityProjektUserGroup")>
    Public Property InternetCityProjektUserGroup() As EntityCollection(Of InternetCityProjektUserGroup)
        Get
            ' This uses the same get-and-initialize pattern as the other collections; only the
            ' target type and the relationship name differ. That name appears in the attribute and
            ' twice in the body, and all three must change together.
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of InternetCityProjektUserGroup)("CynoDor_ProjektManagement.FK_InternetCityProjektUserGroup_InternetCityProjekt", "InternetCityProjektUserGroup")
        End Get
        Set(ByVal Value As EntityCollection(Of InternetCityProjektUserGroup))
            If (Not (Value) Is Nothing) Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of InternetCityProjektUserGroup)("CynoDor_ProjektManagement.FK_InternetCityProjektUserGroup_InternetCityProjekt", "InternetCityProjektUserGroup", Value)
            End If
        End Set
    End Property

    #End Region

End Class
