' Extends SearchData with the joins between tables and with help settings, which default to help
' id 90001 and help config "CynoDor_Modul".
Imports CynoDor.Data

Namespace Types.Search
Public Class SearchConfig
    Inherits SearchData

    ''' <summary>
    ''' Verknüpfungen zwischen Tabellen für das Suchschema
    ''' </summary>
    Public Property Links As New List(Of JoinClause)

    Public Sub New()
        HelpId = 90001
        HelpConfig = "CynoDor_Modul"
    End Sub

    Public Sub New(ByVal searchData As SearchData)
        Me.New()
        ' The defaults from New() are set first; then searchData is passed to CopyProperties with
        ' this instance as the target.
        searchData.CopyProperties(Me)
    End Sub

    Public Property HelpId As Integer
    Public Property HelpConfig As String

End Class
End Namespace
