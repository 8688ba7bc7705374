Namespace Model
''' <summary>
''' Installierte Version einer Komponente (aus Version.xml, Datenbank-Schlüssel oder Assembly), mit Stufe wie VersionNumber2.
''' </summary>
Public Class VersionNo
    Inherits UpdateService.VersionNumber2

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(version As String)
        MyBase.New(version)
    End Sub

End Class
End Namespace
