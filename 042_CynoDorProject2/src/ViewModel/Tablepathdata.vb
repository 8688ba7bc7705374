Namespace ViewModel
    ''' <summary>
    ''' Zeile der Relationspfade: Tabelle einer Gruppe mit ihrem Datei- oder Datenbankpfad.
    ''' </summary>
    Public Class Tablepathdata
        Public Property Groupfoldername As String
        Public Property Groupname As String
        Public Property Tablename As String
        Public Property Pathname As String
        Public Property Path As String
    End Class
End Namespace
