' Defines the data contracts exchanged with a remote license service, and a WCF client that calls
' that service. Liz, Customer and License each keep their values in private backing fields. Their
' property setters compare the incoming value with the stored one, and only on a change store it
' and call RaisePropertyChanged, so bound views are notified. Each class also keeps service
' members it does not declare in ExtensionData, so those members survive a round trip.
' LicenseServiceClient inherits ClientBase and hands every argument unchanged to MyBase.Channel,
' returning whatever the service replies; it holds no state of its own between calls.
Option Strict On
Option Explicit On


Namespace LicenseService
    
    ''' <summary>
    ''' Carries an application name, two counts, two test values and an integer version.
    ''' DataContractSerializer writes only the members marked DataMember, under the contract name
    ''' and namespace given in the attribute. Those two must match what the service sends, or the
    ''' properties deserialize as Nothing or 0 with no error. Serializable additionally lets the
    ''' private fields be serialized directly by field-based formatters.
    ''' </summary>
    <System.SerializableAttribute()>  _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="Liz", [Namespace]:="http://schemas.datacontract.org/2004/07/CynoDor.LicenseData.Model")>  _
    Public Class Liz
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds any data contract members received from the service that this class does not
        ''' declare, so they are written back on the next send. NonSerialized keeps it out of
        ''' field-based serialization, where ExtensionDataObject would not round-trip.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets a field-based stream that lacks this field still deserialize, leaving
        ''' the field at its default (Nothing for strings, 0 for integers) rather than failing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AppNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CountFullField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CountInfoField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TestFirstField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TestLastField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VersionIntegerField As Integer
        
        ''' <summary>
        ''' Browsable(False) hides this from property grids. Unlike the data properties, assigning
        ''' it raises no PropertyChanged, because the extension data is not meant for display.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The setter compares with ReferenceEquals, not string equality. Assigning a different
        ''' string instance with the same text therefore still counts as a change and raises the
        ''' event. Assigning the same instance, or Nothing over Nothing, raises nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AppName() As String
            Get
                Return Me.AppNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.AppNameField, value) <> true) Then
                    Me.AppNameField = value
                    Me.RaisePropertyChanged("AppName")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Integer.Equals compares by value. Setting 5 when the field already holds 5 does nothing,
        ''' while setting 5 over 4 stores it and raises "CountFull" once.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CountFull() As Integer
            Get
                Return Me.CountFullField
            End Get
            Set
                If (Me.CountFullField.Equals(value) <> true) Then
                    Me.CountFullField = value
                    ' The string must match the property name exactly, because handlers and data
                    ' bindings look the property up by it. Renaming the property without changing
                    ' this literal silently stops updates reaching bound views.
                    Me.RaisePropertyChanged("CountFull")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CountInfo() As Integer
            Get
                Return Me.CountInfoField
            End Get
            Set
                If (Me.CountInfoField.Equals(value) <> true) Then
                    Me.CountInfoField = value
                    Me.RaisePropertyChanged("CountInfo")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Same value comparison as CountFull; whatever meaning a test value has is decided by the
        ''' service, and nothing here checks its range.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TestFirst() As Integer
            Get
                Return Me.TestFirstField
            End Get
            Set
                If (Me.TestFirstField.Equals(value) <> true) Then
                    Me.TestFirstField = value
                    Me.RaisePropertyChanged("TestFirst")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TestLast() As Integer
            Get
                Return Me.TestLastField
            End Get
            Set
                If (Me.TestLastField.Equals(value) <> true) Then
                    Me.TestLastField = value
                    Me.RaisePropertyChanged("TestLast")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The version travels as a plain Integer here, unlike License, which carries both a
        ''' System.Version and a string form.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VersionInteger() As Integer
            Get
                Return Me.VersionIntegerField
            End Get
            Set
                If (Me.VersionIntegerField.Equals(value) <> true) Then
                    Me.VersionIntegerField = value
                    Me.RaisePropertyChanged("VersionInteger")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Handlers run synchronously on whichever thread assigns the property, including the
        ''' thread that deserializes a service reply.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected, so derived classes can notify for their own properties through the same
        ''' event. The field is already stored before this runs, so a handler reading the property
        ''' sees the new value. With no subscribers, RaiseEvent does nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Customer record as the service describes it: identifiers, names, mail address, description
    ''' and registration key. It is returned by GetCustomer, and its mail can be changed through
    ''' UpdateCustomerMail. Like Liz, it only notifies on actual changes, and it round-trips unknown
    ''' members through ExtensionData.
    ''' </summary>
    <System.SerializableAttribute()>  _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="Customer", [Namespace]:="http://schemas.datacontract.org/2004/07/CynoDor.LicenseData.Model")>  _
    Public Class Customer
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' A Guid field defaults to Guid.Empty when the service omits it, so Guid.Empty, not
        ''' Nothing, is what an absent identifier looks like here.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CustomerIDField As System.Guid
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EMailField As String
        
        ''' <summary>
        ''' Nullable, so an absent value is Nothing and stays distinct from 0.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private KundenIDField As System.Nullable(Of Integer)
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PartnerIDField As System.Nullable(Of System.Guid)
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RegistrationKeyField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ShortNameField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CustomerID() As System.Guid
            Get
                Return Me.CustomerIDField
            End Get
            Set
                ' Guid.Equals compares the 128-bit value. Assigning an equal Guid built separately
                ' raises no event.
                If (Me.CustomerIDField.Equals(value) <> true) Then
                    Me.CustomerIDField = value
                    Me.RaisePropertyChanged("CustomerID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Description() As String
            Get
                Return Me.DescriptionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DescriptionField, value) <> true) Then
                    Me.DescriptionField = value
                    Me.RaisePropertyChanged("Description")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EMail() As String
            Get
                Return Me.EMailField
            End Get
            Set
                If (Object.ReferenceEquals(Me.EMailField, value) <> true) Then
                    Me.EMailField = value
                    Me.RaisePropertyChanged("EMail")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property KundenID() As System.Nullable(Of Integer)
            Get
                Return Me.KundenIDField
            End Get
            Set
                ' Nullable(Of Integer).Equals treats two Nothing values as equal, so clearing an
                ' already empty value raises nothing. Going from Nothing to 0, or from 0 to
                ' Nothing, is a change and raises "KundenID".
                If (Me.KundenIDField.Equals(value) <> true) Then
                    Me.KundenIDField = value
                    Me.RaisePropertyChanged("KundenID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property PartnerID() As System.Nullable(Of System.Guid)
            Get
                Return Me.PartnerIDField
            End Get
            Set
                ' Same Nullable comparison as KundenID, applied to a Guid: Nothing and Guid.Empty
                ' are different values, so switching between them raises the event.
                If (Me.PartnerIDField.Equals(value) <> true) Then
                    Me.PartnerIDField = value
                    Me.RaisePropertyChanged("PartnerID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RegistrationKey() As String
            Get
                Return Me.RegistrationKeyField
            End Get
            Set
                ' Reference comparison, as with the other strings. Reading a key back from a fresh
                ' service reply and assigning it raises the event even if the text is unchanged,
                ' because deserialization creates a new string instance.
                If (Object.ReferenceEquals(Me.RegistrationKeyField, value) <> true) Then
                    Me.RegistrationKeyField = value
                    Me.RaisePropertyChanged("RegistrationKey")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ShortName() As String
            Get
                Return Me.ShortNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ShortNameField, value) <> true) Then
                    Me.ShortNameField = value
                    Me.RaisePropertyChanged("ShortName")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' A single license record as returned by GetLicense and GetServerLicense. It ties an
    ''' application and a customer to a server name and catalog, with counts, flags, an optional end
    ''' date and version data. No rule linking these members is enforced here; every setter is
    ''' independent.
    ''' </summary>
    <System.SerializableAttribute()>  _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="License", [Namespace]:="http://schemas.datacontract.org/2004/07/CynoDor.LicenseData.Model")>  _
    Public Class License
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Boolean fields default to False when absent from the stream, so a missing Activated
        ''' reads the same as an explicit False.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ActivatedField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ApplicationIDField As System.Guid
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ApplicationNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CatalogField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CodeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CountFullField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CountInfoField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CustomerIDField As System.Guid
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LicenseIDField As System.Guid
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ManagementVersionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ServerNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UpdateableField As Boolean
        
        ''' <summary>
        ''' Nothing means the service sent no end date. Callers must check HasValue before reading
        ''' Value, or they get an InvalidOperationException.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ValidToField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' System.Version is a reference type, so this field starts as Nothing, and a reply without
        ''' it leaves Version Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VersionField As System.Version
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VersionStringField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Activated() As Boolean
            Get
                Return Me.ActivatedField
            End Get
            Set
                If (Me.ActivatedField.Equals(value) <> true) Then
                    Me.ActivatedField = value
                    Me.RaisePropertyChanged("Activated")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ApplicationID() As System.Guid
            Get
                Return Me.ApplicationIDField
            End Get
            Set
                If (Me.ApplicationIDField.Equals(value) <> true) Then
                    Me.ApplicationIDField = value
                    Me.RaisePropertyChanged("ApplicationID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ApplicationName() As String
            Get
                Return Me.ApplicationNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ApplicationNameField, value) <> true) Then
                    Me.ApplicationNameField = value
                    Me.RaisePropertyChanged("ApplicationName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Catalog() As String
            Get
                Return Me.CatalogField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CatalogField, value) <> true) Then
                    Me.CatalogField = value
                    Me.RaisePropertyChanged("Catalog")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Code() As String
            Get
                Return Me.CodeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CodeField, value) <> true) Then
                    Me.CodeField = value
                    Me.RaisePropertyChanged("Code")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CountFull() As Integer
            Get
                Return Me.CountFullField
            End Get
            Set
                If (Me.CountFullField.Equals(value) <> true) Then
                    Me.CountFullField = value
                    Me.RaisePropertyChanged("CountFull")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CountInfo() As Integer
            Get
                Return Me.CountInfoField
            End Get
            Set
                If (Me.CountInfoField.Equals(value) <> true) Then
                    Me.CountInfoField = value
                    Me.RaisePropertyChanged("CountInfo")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CustomerID() As System.Guid
            Get
                Return Me.CustomerIDField
            End Get
            Set
                If (Me.CustomerIDField.Equals(value) <> true) Then
                    Me.CustomerIDField = value
                    Me.RaisePropertyChanged("CustomerID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Description() As String
            Get
                Return Me.DescriptionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DescriptionField, value) <> true) Then
                    Me.DescriptionField = value
                    Me.RaisePropertyChanged("Description")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LicenseID() As System.Guid
            Get
                Return Me.LicenseIDField
            End Get
            Set
                If (Me.LicenseIDField.Equals(value) <> true) Then
                    Me.LicenseIDField = value
                    Me.RaisePropertyChanged("LicenseID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ManagementVersion() As String
            Get
                Return Me.ManagementVersionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ManagementVersionField, value) <> true) Then
                    Me.ManagementVersionField = value
                    Me.RaisePropertyChanged("ManagementVersion")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ServerName() As String
            Get
                Return Me.ServerNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ServerNameField, value) <> true) Then
                    Me.ServerNameField = value
                    Me.RaisePropertyChanged("ServerName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Updateable() As Boolean
            Get
                Return Me.UpdateableField
            End Get
            Set
                If (Me.UpdateableField.Equals(value) <> true) Then
                    Me.UpdateableField = value
                    Me.RaisePropertyChanged("Updateable")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ValidTo() As System.Nullable(Of Date)
            Get
                Return Me.ValidToField
            End Get
            Set
                ' Nullable(Of Date).Equals compares the full tick count. Two dates on the same day
                ' but with different times count as a change.
                If (Me.ValidToField.Equals(value) <> true) Then
                    Me.ValidToField = value
                    Me.RaisePropertyChanged("ValidTo")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Version() As System.Version
            Get
                Return Me.VersionField
            End Get
            Set
                ' Compared by reference, not by version number. Assigning New Version(1, 2) over
                ' an existing 1.2 instance raises "Version" even though the numbers match.
                If (Object.ReferenceEquals(Me.VersionField, value) <> true) Then
                    Me.VersionField = value
                    Me.RaisePropertyChanged("Version")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Kept separately from Version: setting one never updates the other, so the two can
        ''' disagree if only one is assigned.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VersionString() As String
            Get
                Return Me.VersionStringField
            End Get
            Set
                If (Object.ReferenceEquals(Me.VersionStringField, value) <> true) Then
                    Me.VersionStringField = value
                    Me.RaisePropertyChanged("VersionString")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised from each setter only after the backing field has been updated.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Typed proxy for the license service contract. ClientBase creates the channel from the chosen
    ''' endpoint and opens it on the first call. The caller owns each instance and should Close it
    ''' after use, or Abort it once it has faulted, because a faulted channel cannot be reused.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class LicenseServiceClient
        Inherits System.ServiceModel.ClientBase(Of Global.CynoDor.Project.Management.[Shared].LicenseService.ILicenseService)
        Implements Global.CynoDor.Project.Management.[Shared].LicenseService.ILicenseService
        
        ''' <summary>
        ''' Uses the single client endpoint configured for this contract in the application
        ''' configuration. Construction fails if there is none, or more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Picks the named client endpoint from configuration, which is needed when several
        ''' endpoints exist for the same contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes binding and behaviours from the named endpoint, but replaces its address with this
        ''' string, which must be a valid absolute URI.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, but the EndpointAddress can also carry identity and
        ''' headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration file at all: binding and address come entirely from code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Sends the key, server name, catalog and a LizMDB value to the service, and returns the
        ''' service's string reply unchanged. Service faults and communication errors are thrown to
        ''' the caller, not caught here.
        ''' </summary>
        Public Function GetCustomerID(ByVal key As String, ByVal serverName As String, ByVal catalog As String, ByVal liz As Global.CynoDor.Project.Management.[Shared].LicenseService.LizMDB) As String Implements Global.CynoDor.Project.Management.[Shared].LicenseService.ILicenseService.GetCustomerID
            Return MyBase.Channel.GetCustomerID(key, serverName, catalog, liz)
        End Function
        
        ''' <summary>
        ''' Returns the Customer the service builds for this Guid. Whether an unknown Guid yields
        ''' Nothing or a fault is decided by the service.
        ''' </summary>
        Public Function GetCustomer(ByVal customerID As System.Guid) As Global.CynoDor.Project.Management.[Shared].LicenseService.Customer Implements Global.CynoDor.Project.Management.[Shared].LicenseService.ILicenseService.GetCustomer
            Return MyBase.Channel.GetCustomer(customerID)
        End Function
        
        ''' <summary>
        ''' Passes the Guid and mail address straight through. The Customer objects the caller
        ''' already holds are not updated; fetch again with GetCustomer to see the change.
        ''' </summary>
        Public Sub UpdateCustomerMail(ByVal customerID As System.Guid, ByVal eMail As String) Implements Global.CynoDor.Project.Management.[Shared].LicenseService.ILicenseService.UpdateCustomerMail
            MyBase.Channel.UpdateCustomerMail(customerID, eMail)
        End Sub
        
        ''' <summary>
        ''' Returns the array the service sends. It can be empty or Nothing when there are no
        ''' licenses, so check both before iterating.
        ''' </summary>
        Public Function GetLicense(ByVal customerID As System.Guid) As Global.CynoDor.Project.Management.[Shared].LicenseService.License() Implements Global.CynoDor.Project.Management.[Shared].LicenseService.ILicenseService.GetLicense
            Return MyBase.Channel.GetLicense(customerID)
        End Function
        
        ''' <summary>
        ''' Narrows the query to one server name and catalog. The strings are passed as given, with
        ''' no trimming or case folding, so any matching rules are applied by the service.
        ''' </summary>
        Public Function GetServerLicense(ByVal customerID As System.Guid, ByVal serverName As String, ByVal catalog As String) As Global.CynoDor.Project.Management.[Shared].LicenseService.License() Implements Global.CynoDor.Project.Management.[Shared].LicenseService.ILicenseService.GetServerLicense
            Return MyBase.Channel.GetServerLicense(customerID, serverName, catalog)
        End Function
        
        ''' <summary>
        ''' Asks the service to create a test license for the customer, application, server and
        ''' catalog. It returns nothing, so the caller must call GetLicense or GetServerLicense to
        ''' see the result.
        ''' </summary>
        Public Sub CreateTestLicense(ByVal customerID As System.Guid, ByVal appName As String, ByVal serverName As String, ByVal catalog As String) Implements Global.CynoDor.Project.Management.[Shared].LicenseService.ILicenseService.CreateTestLicense
            MyBase.Channel.CreateTestLicense(customerID, appName, serverName, catalog)
        End Sub
    End Class
End Namespace
