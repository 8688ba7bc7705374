' Adds the newest-version member to the partial UpdateInfo contract, backed by the field and
' change notification declared in the other part.
Imports System.ComponentModel
Namespace UpdateService
Partial Public Class UpdateInfo
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Comparison is by reference, so changing parts of the same VersionNumber2 object and
    ''' reassigning it raises no notification.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
    Public Property _NewestVersion As VersionNumber2
        Get
            Return Me._NewestVersionField
        End Get
        Set(value As VersionNumber2)
            If (Object.ReferenceEquals(Me._NewestVersionField, value) <> True) Then
                Me._NewestVersionField = value
                Me.RaisePropertyChanged("_NewestVersion")
            End If
        End Set
    End Property

End Class

End Namespace
