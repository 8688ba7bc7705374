' Four-part version number exchanged with the update service as a data contract and exposed
' through IVersionNumber. The underscored members are the serialized fields, and Major, Minor,
' Revision and Build forward to them. Init parses dotted text into these fields, while CompareTo
' and IsBuildUpdate compare instances. KnownType lets a VersionNumber2 travel where a
' VersionNumber is declared, and VersionNumber2 overrides Init to strip a leading stage letter
' first.
Imports System.ComponentModel
Imports CynoDor.Contracts.Update.Model

Namespace UpdateService
<System.Diagnostics.DebuggerStepThroughAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
 System.Runtime.Serialization.DataContractAttribute(Name:="VersionNumber", [Namespace]:="http://schemas.datacontract.org/2004/07/CynoDor.UpdateService"),
 System.SerializableAttribute(),
 System.Runtime.Serialization.KnownTypeAttribute(GetType(VersionNumber2))>
Public Class VersionNumber
    Implements System.Runtime.Serialization.IExtensibleDataObject, INotifyPropertyChanged, IVersionNumber

#Region "Generated Code"
    <NonSerialized()>
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    Private _BuildField As Integer

    Private _MajorField As Integer

    Private _MinorField As Integer

    Private _RevisionField As Integer

    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
    Public Property _Build As Integer
        Get
            Return Me._BuildField
        End Get
        Set(value As Integer)
            ' Integer equality gates the notification, so setting the same value raises nothing.
            If (Me._BuildField.Equals(value) <> True) Then
                Me._BuildField = value
                Me.RaisePropertyChanged("_Build")
            End If
        End Set
    End Property
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
    Public Property _Major As Integer
        Get
            Return Me._MajorField
        End Get
        Set(value As Integer)
            If (Me._MajorField.Equals(value) <> True) Then
                Me._MajorField = value
                Me.RaisePropertyChanged("_Major")
            End If
        End Set
    End Property
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
    Public Property _Minor As Integer
        Get
            Return Me._MinorField
        End Get
        Set(value As Integer)
            If (Me._MinorField.Equals(value) <> True) Then
                Me._MinorField = value
                Me.RaisePropertyChanged("_Minor")
            End If
        End Set
    End Property
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
    Public Property _Revision As Integer
        Get
            Return Me._RevisionField
        End Get
        Set(value As Integer)
            If (Me._RevisionField.Equals(value) <> True) Then
                Me._RevisionField = value
                Me.RaisePropertyChanged("_Revision")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Parses at once. Because Init is Overridable, a derived override runs here too, and bad text
    ''' makes construction throw ArgumentException.
    ''' </summary>
    Public Sub New(version As String)
        Init(version)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Vergleicht diese Versionsnummer mit einer anderen Versionsnummer
    ''' </summary>
    ''' <param name="version2">Zu vergleichende Version</param>
    ''' <returns>
    ''' 1 --> Diese Version ist aktueller als version2,
    ''' -1 --> Diese Version ist älter als version2,
    ''' 0 --> Beide Versionen sind identisch</returns>
    Public Function CompareTo(version2 As IVersionNumber) As Integer Implements IVersionNumber.CompareTo
        'Versionen vergleichen
        If version2 Is Nothing Then
            Throw New ArgumentException("version2 can't be nothing.")
        End If

        'Major vergleichen
        Dim MajorCheck As Integer = Me.Major.CompareTo(version2.Major)
        If MajorCheck <> 0 Then
            Return MajorCheck
        End If

        'Minor vergleichen
        Dim MinorCheck As Integer = Me.Minor.CompareTo(version2.Minor)
        If MinorCheck <> 0 Then
            Return MinorCheck
        End If

        'Revision Überprüfen
        Dim RevisionCheck = Me.Revision.CompareTo(version2.Revision)
        ' Build is reached only when Major, Minor and Revision are all equal.
        If RevisionCheck <> 0 Then Return RevisionCheck

        'Build vergleichen
        Return Me.Build.CompareTo(version2.Build)
    End Function

    ''' <summary>
    ''' Forwards to _Major, so a change here raises PropertyChanged for _Major, not for Major; the
    ''' same holds for Minor, Revision and Build.
    ''' </summary>
    Public Property Major() As Integer Implements IVersionNumber.Major
        Get
            Return Me._Major
        End Get
        Set(value As Integer)
            Me._Major = value
        End Set
    End Property
    Public Property Minor() As Integer Implements IVersionNumber.Minor
        Get
            Return Me._Minor
        End Get
        Set(value As Integer)
            Me._Minor = value
        End Set
    End Property
    Public Property Revision() As Integer Implements IVersionNumber.Revision
        Get
            Return Me._Revision
        End Get
        Set(value As Integer)
            Me._Revision = value
        End Set
    End Property
    Public Property Build() As Integer Implements IVersionNumber.Build
        Get
            Return Me._Build
        End Get
        Set(value As Integer)
            Me._Build = value
        End Set
    End Property
    Public ReadOnly Property FullDisplay As String Implements IVersionNumber.FullDisplay
        Get
            Return Me._Major.ToString & "." & Me._Minor.ToString & "." & Me._Revision.ToString & "." & Me._Build.ToString
        End Get
    End Property

    Public ReadOnly Property ShortDisplay As String Implements IVersionNumber.ShortDisplay
        Get
            Dim part As String = Me._Major.ToString & "." & Me._Minor.ToString
            If Me._Revision > 0 OrElse Me._Build > 0 Then part &= "." & Me._Revision.ToString
            If Me._Build > 0 Then part &= "." & Me._Build.ToString
            Return part
        End Get
    End Property

    Public Overridable Sub Init(version As String) Implements IVersionNumber.Init
        ' Fewer than two parts throws, and a fifth or later part is ignored because no case
        ' handles it. A missing Revision or Build keeps its current value, which is zero on a new
        ' instance. Integer.TryParse accepts surrounding whitespace and a sign, so a part such as
        ' -1 is stored.
        Dim parts As String() = version.Split(New Char() {"."c})
        If parts.Length < 2 Then Throw New ArgumentException(version)

        For i As Integer = 0 To parts.Length - 1
            Select Case i
                Case 0 'Major
                    ' The property is passed ByRef, so VB writes TryParse's output back through
                    ' the setter after the call. On failure that writes 0 before the throw, and
                    ' parts parsed earlier stay changed.
                    If Not Integer.TryParse(parts(0), _Major) Then
                        Throw New ArgumentException(version)
                    End If

                Case 1 'Minor
                    If Not Integer.TryParse(parts(1), _Minor) Then
                        Throw New ArgumentException(version)
                    End If

                Case 2 'Revision
                    If Not Integer.TryParse(parts(2), _Revision) Then
                        Throw New ArgumentException(version)
                    End If

                Case 3 'Build
                    If Not Integer.TryParse(parts(3), _Build) Then
                        Throw New ArgumentException(version)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Returns True when Major, Minor and Revision all match, whatever the Build, so an identical
    ''' version also counts. Or evaluates every comparison, and a Nothing argument throws.
    ''' </summary>
    Public Function IsBuildUpdate(installVersion As IVersionNumber) As Boolean Implements IVersionNumber.IsBuildUpdate
        If Not installVersion.Major.Equals(Me.Major) _
                 Or Not installVersion.Minor.Equals(Me.Minor) _
                 Or Not installVersion.Revision.Equals(Me.Revision) _
                 Then
            Return False
        End If
        Return True
    End Function

#End Region

End Class
End Namespace
