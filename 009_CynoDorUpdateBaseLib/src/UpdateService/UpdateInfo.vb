' Data contract describing an available update as returned by the update service: application and
' component names, file name, title, message, zip size and what's-new links. Each member is
' required on deserialization. Setters raise PropertyChanged with the underscored member name, and
' only when a different reference is assigned. Unknown incoming members are kept in ExtensionData.
' The newest-version member and the INotifyPropertyChanged interface declaration live in the other
' part of this partial class.
Imports System.Runtime.Serialization

Namespace UpdateService
#Region "Generated Code"

    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
     DataContractAttribute(Name:="UpdateInfo", [Namespace]:="http://schemas.datacontract.org/2004/07/CynoDor.UpdateService"),
     System.SerializableAttribute()>
    Partial Public Class UpdateInfo
        Implements IExtensibleDataObject

        <System.NonSerializedAttribute()>
        Private extensionDataField As ExtensionDataObject

        Private _AppNameField As String

        Private _ComponentNameField As String

        Private _FilenameField As String

        Private _NewestVersionField As VersionNumber2

        Private _TitleField As String

        Private _UpdateMessageField As String

        ''' <summary>
        ''' Replacing elements inside the same array raises no change notification; only assigning a
        ''' different array does.
        ''' </summary>
        Private _WhatsNewFilesField() As CynoDorHyperlink

        ''' <summary>
        ''' The zip size travels as text, so any numeric use needs parsing by the caller.
        ''' </summary>
        Private _ZipFileSizeField As String

        Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' The data contract serializer rejects a message that lacks this member. Notifications
        ''' carry the name _AppName, so bindings must target the underscored names.
        ''' </summary>
        <DataMemberAttribute(IsRequired:=True)>
        Public Property _AppName() As String
            Get
                Return Me._AppNameField
            End Get
            Set(value As String)
                ' ReferenceEquals on strings makes assigning the identical instance a no-op, while
                ' an equal string in another instance still notifies.
                If (Object.ReferenceEquals(Me._AppNameField, value) <> True) Then
                    Me._AppNameField = value
                    Me.RaisePropertyChanged("_AppName")
                End If
            End Set
        End Property

        <DataMemberAttribute(IsRequired:=True)>
        Public Property _ComponentName() As String
            Get
                Return Me._ComponentNameField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me._ComponentNameField, value) <> True) Then
                    Me._ComponentNameField = value
                    Me.RaisePropertyChanged("_ComponentName")
                End If
            End Set
        End Property

        <DataMemberAttribute(IsRequired:=True)>
        Public Property _Filename() As String
            Get
                Return Me._FilenameField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me._FilenameField, value) <> True) Then
                    Me._FilenameField = value
                    Me.RaisePropertyChanged("_Filename")
                End If
            End Set
        End Property

        <DataMemberAttribute(IsRequired:=True)>
        Public Property _Title() As String
            Get
                Return Me._TitleField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me._TitleField, value) <> True) Then
                    Me._TitleField = value
                    Me.RaisePropertyChanged("_Title")
                End If
            End Set
        End Property

        <DataMemberAttribute(IsRequired:=True)>
        Public Property _UpdateMessage() As String
            Get
                Return Me._UpdateMessageField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me._UpdateMessageField, value) <> True) Then
                    Me._UpdateMessageField = value
                    Me.RaisePropertyChanged("_UpdateMessage")
                End If
            End Set
        End Property

        <DataMemberAttribute(IsRequired:=True)>
        Public Property _WhatsNewFiles() As CynoDorHyperlink()
            Get
                Return Me._WhatsNewFilesField
            End Get
            Set(value As CynoDorHyperlink())
                If (Object.ReferenceEquals(Me._WhatsNewFilesField, value) <> True) Then
                    Me._WhatsNewFilesField = value
                    Me.RaisePropertyChanged("_WhatsNewFiles")
                End If
            End Set
        End Property

        <DataMemberAttribute(IsRequired:=True)>
        Public Property _ZipFileSize() As String
            Get
                Return Me._ZipFileSizeField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me._ZipFileSizeField, value) <> True) Then
                    Me._ZipFileSizeField = value
                    Me.RaisePropertyChanged("_ZipFileSize")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Implements the interface declared in the NewestVersion part of this class. Until a
        ''' consumer attaches a handler, RaiseEvent does nothing.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Every setter in both parts passes its own underscored member name here.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

#End Region

End Namespace
