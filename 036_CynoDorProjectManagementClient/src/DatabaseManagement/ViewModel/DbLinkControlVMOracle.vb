' Provides the db link view model for Oracle. Integrated security is fixed to off, and Direct and
' Schema are exposed as fields stored on DbLinkModel.DbLinkSource. Their defaults and tooltips
' come from MetaDataAttribute entries on DatabasePathMetaDataKey values, and each attribute is
' looked up once and cached. The getters fall back to a value when the model or its source is
' missing, but the setters need both to exist. Notifications for Direct and Schema are raised
' again with the base RaisePropertyChanges and whenever AdditionalSettings changes.
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports CynoDor.Contracts.Management
Imports CynoDor.Project.ManagementData

Namespace DatabaseManagement.ViewModel

    Public Class DbLinkControlVMOracle
        Inherits DbLinkControlVMBase


#Region "Constructors"

#End Region

#Region "Commands"

#End Region

#Region "Properties"

        ''' <summary>
        ''' This always reports False and discards any assignment, so an Oracle link never uses
        ''' integrated security.
        ''' </summary>
        Public Overrides Property IntegratedSecurity As Boolean
            Get
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property


        Private _DirectProperties As MetaDataAttribute

        Private ReadOnly Property DirectProperties As MetaDataAttribute
            Get
                ' The metadata is read on first access, and later calls reuse the cached
                ' attribute.
                If _DirectProperties.IsNull Then
                    _DirectProperties = GetEnumAttribute(Of MetaDataAttribute)(DatabasePathMetaDataKey.Direct)
                End If
                Return _DirectProperties
            End Get
        End Property

        Public ReadOnly Property DirectDefaultVersion As Boolean
            Get
                ' The stored default goes through CBool, so it must convert to a Boolean; for
                ' example, "True" gives True.
                Return CBool(DirectProperties.DefaultValue)
            End Get
        End Property

        Public Property Direct As Boolean
            Get
                If DbLinkModel.IsNull OrElse DbLinkModel.DbLinkSource.IsNull Then
                    ' Without a model or source, this falls back to the metadata default. Schema,
                    ' by contrast, falls back to an empty string.
                    Return CBool(DirectProperties.DefaultValue)
                Else
                    Return DbLinkModel.DbLinkSource.Direct
                End If
            End Get
            Set
                ' The value is written straight to DbLinkSource, so both DbLinkModel and its
                ' source must be non-null.
                DbLinkModel.DbLinkSource.Direct = Value
                RaisePropertyChanged(Function() Direct)
            End Set
        End Property

        Public ReadOnly Property DirectTooltip As String
            Get
                Return DirectProperties.Description
            End Get
        End Property

        Private _SchemaProperties As MetaDataAttribute

        Private ReadOnly Property SchemaProperties As MetaDataAttribute
            Get
                If _SchemaProperties.IsNull Then
                    _SchemaProperties = GetEnumAttribute(Of MetaDataAttribute)(DatabasePathMetaDataKey.Schema)
                End If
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
                If DbLinkModel.IsNull OrElse DbLinkModel.DbLinkSource.IsNull Then
                    ' This returns an empty string here, not SchemaDefaultVersion.
                    Return String.Empty
                Else
                    Return DbLinkModel.DbLinkSource.Schema
                End If
            End Get
            Set
                DbLinkModel.DbLinkSource.Schema = Value
                RaisePropertyChanged(Function() Schema)
            End Set
        End Property

        Public ReadOnly Property SchemaTooltip As String
            Get
                Return SchemaProperties.Description
            End Get
        End Property

#End Region

#Region "Methods"

        Protected Overrides Sub ExecuteCreateCommand()
        End Sub

        Protected Overrides Sub RaisePropertyChanges()
            ' The base notifications fire first, then Direct and Schema, whose getters read
            ' through DbLinkModel.
            MyBase.RaisePropertyChanges()
            RaisePropertyChanged(Function() Direct)
            RaisePropertyChanged(Function() Schema)
        End Sub

#End Region

#Region "Events"

        Private Sub Me_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles MyBase.PropertyChanged
            Select Case e.PropertyName
                ' An AdditionalSettings change raises Direct and Schema again, so bindings read
                ' them afresh.
                Case NameOf(AdditionalSettings)
                    RaisePropertyChanged(Function() Direct)
                    RaisePropertyChanged(Function() Schema)
            End Select
        End Sub

#End Region

    End Class

End Namespace
