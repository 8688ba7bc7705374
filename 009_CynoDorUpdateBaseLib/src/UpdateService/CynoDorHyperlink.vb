' Data-contract type for a named link exchanged with the update service, carrying a display name
' and a URL and reporting changes through INotifyPropertyChanged. Unknown members received from
' the service are kept in ExtensionData for round-tripping. The convenience constructor derives
' the name from the URL.
Imports System.ComponentModel
Imports System.IO

Namespace UpdateService
<System.Diagnostics.DebuggerStepThroughAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
 System.Runtime.Serialization.DataContractAttribute(Name:="CynoDorHyperlink", [Namespace]:="http://schemas.datacontract.org/2004/07/CynoDor.UpdateService"),
 System.SerializableAttribute()>
Public Class CynoDorHyperlink
    Implements System.Runtime.Serialization.IExtensibleDataObject, INotifyPropertyChanged

#Region "Generated Code"

    ''' <summary>
    ''' NonSerialized keeps extension data out of binary serialization under SerializableAttribute;
    ''' the data contract serializer carries it through IExtensibleDataObject instead.
    ''' </summary>
    <System.NonSerializedAttribute()>
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    Private _NameField As String

    Private _UrlField As String

    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    ''' <summary>
    ''' IsRequired makes deserialization fail when the incoming message lacks this member. The
    ''' setter compares references, so assigning an equal string held in a different instance still
    ''' raises PropertyChanged.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
    Public Property _Name() As String
        Get
            Return Me._NameField
        End Get
        Set(value As String)
            If (Object.ReferenceEquals(Me._NameField, value) <> True) Then
                Me._NameField = value
                Me.RaisePropertyChanged("_Name")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
    Public Property _Url() As String
        Get
            Return Me._UrlField
        End Get
        Set(value As String)
            If (Object.ReferenceEquals(Me._UrlField, value) <> True) Then
                Me._UrlField = value
                Me.RaisePropertyChanged("_Url")
            End If
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

    ''' <summary>
    ''' Uses the URL's final path segment as the name, so a link ending in docs/news.pdf gets the
    ''' name news.pdf. newUrl must not be Nothing. Both setters raise PropertyChanged, but no
    ''' handler can be attached yet inside the constructor.
    ''' </summary>
    Public Sub New(newUrl As Uri)
        MyBase.New()
        Me._Url = newUrl.ToString
        Me._Name = Path.GetFileName(Me._Url)
    End Sub

End Class
End Namespace
