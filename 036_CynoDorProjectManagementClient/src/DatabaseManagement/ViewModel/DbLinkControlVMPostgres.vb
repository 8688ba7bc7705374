' A PostgreSQL link view model that adds Port and Schema to the shared base and reads and writes
' both directly on DbLinkModel.DbLinkSource. Default values and tooltips come from the
' MetaDataAttribute on the matching DatabasePathMetaDataKey members and are cached after the first
' lookup. The class listens to its own PropertyChanged and re-announces Port whenever
' AdditionalSettings changes. Its RaisePropertyChanges override extends the base refresh with
' DatabaseName, Port and Schema.
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.DatabaseManagement.ViewModel
Imports CynoDor.Contracts.Management
Imports System.ComponentModel

Namespace DatabaseManagement.ViewModel
    Public Class DbLinkControlVMPostgres
        Inherits DbLinkControlVMBase


        Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Bindings on Port are told to re-read it whenever the base reports a change to
        ''' AdditionalSettings.
        ''' </summary>
        Private Sub Me_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles MyBase.PropertyChanged
            Select Case e.PropertyName
                Case NameOf(AdditionalSettings)
                    RaisePropertyChanged(Function() Port)
            End Select
        End Sub

        Private _PortProperties As MetaDataAttribute
        Private ReadOnly Property PortProperties() As MetaDataAttribute
            Get
                ' The attribute is looked up once via reflection on the enum member, and the
                ' cached instance is reused afterwards.
                If _PortProperties.IsNull Then _PortProperties = DatabasePathMetaDataKey.Port.GetEnumAttribute(Of MetaDataAttribute)
                Return _PortProperties
            End Get
        End Property

        Public ReadOnly Property PortDefaultVersion As String
            Get
                Return PortProperties.DefaultValue
            End Get
        End Property

        Public Property Port As String
            Get
                ' With no model or no link source, the getter returns an empty string, so bindings
                ' show an empty box instead of failing.
                If DbLinkModel.IsNull OrElse DbLinkModel.DbLinkSource.IsNull Then Return String.Empty
                Return DbLinkModel.DbLinkSource.Port
            End Get
            Set(value As String)
                ' The value goes straight into the link source. Raising the change afterwards
                ' keeps other bindings on Port in sync.
                DbLinkModel.DbLinkSource.Port = value
                RaisePropertyChanged(Function() Port)
            End Set
        End Property

        Public ReadOnly Property PortTooltip As String
            Get
                Return PortProperties.Description
            End Get
        End Property


        Private _SchemaProperties As MetaDataAttribute
        Private ReadOnly Property SchemaProperties() As MetaDataAttribute
            Get
                If _SchemaProperties.IsNull Then _SchemaProperties = DatabasePathMetaDataKey.Schema.GetEnumAttribute(Of MetaDataAttribute)
                Return _SchemaProperties
            End Get
        End Property

        Public ReadOnly Property SchemaDefaultVersion As String
            Get
                Return SchemaProperties.DefaultValue
            End Get
        End Property

        Public Property Schema As String
            Get
                ' Same guard as for Port: with no model or source, the getter returns an empty
                ' string.
                If DbLinkModel.IsNull OrElse DbLinkModel.DbLinkSource.IsNull Then Return String.Empty
                Return DbLinkModel.DbLinkSource.Schema
            End Get
            Set(value As String)
                DbLinkModel.DbLinkSource.Schema = value
                RaisePropertyChanged(Function() Schema)
            End Set
        End Property

        Public ReadOnly Property SchemaTooltip As String
            Get
                Return SchemaProperties.Description
            End Get
        End Property

        Protected Overrides Sub ExecuteCreateCommand()

        End Sub

        ''' <summary>
        ''' Called by the base to refresh all bindings, for example after a new DbLinkModel arrives.
        ''' The added names cover the properties this class defines.
        ''' </summary>
        Protected Overrides Sub RaisePropertyChanges()
            MyBase.RaisePropertyChanges()
            RaisePropertyChanged(Function() DatabaseName)
            RaisePropertyChanged(Function() Port)
            RaisePropertyChanged(Function() Schema)
        End Sub

        ''' <summary>
        ''' PostgreSQL links here always report IntegratedSecurity as False, and assignments are
        ''' ignored.
        ''' </summary>
        Public Overrides Property IntegratedSecurity As Boolean
            Get
                Return False
            End Get
            Set(value As Boolean)
                ' Nothing to do
            End Set
        End Property

    End Class
End Namespace
