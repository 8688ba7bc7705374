''' <summary>
''' An ArgumentException that also carries an ExceptionKeyEnums key and an ExceptionTypeEnums type,
''' set by the constructor and publicly settable afterwards.
''' </summary>
Public Class KeyException
    Inherits ArgumentException

    Public Property Key As ExceptionKeyEnums
    Public Property Type As ExceptionTypeEnums

    Sub New(ByVal message As String, ByVal errorkey As ExceptionKeyEnums, ByVal errortype As ExceptionTypeEnums)
        MyBase.New(message)
        Me.Key = errorkey
        Me.Type = errortype
    End Sub

End Class
