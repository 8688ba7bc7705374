Namespace ConflictManagement.DataTypes

    ''' <summary>
    ''' Zielgruppe im Konfliktmanagement (Gruppenauswahl, gruppiert nach Ordner).
    ''' </summary>
    Public Class LinqGroupListItem
        Public Property Name As String
        Public Property GroupFolderName As String
    End Class

    ''' <summary>
    ''' Tabelle der Arbeitsmappe mit ihrer Gruppe.
    ''' </summary>
    Public Class LinqWorkbookList
        Public Property TableName As String
        Public Property GroupName As String
    End Class

    ''' <summary>
    ''' Ergebnis des Konfliktmanagement-Dialogs.
    ''' </summary>
    Public Enum DialogResultEnum
        Ok
        Ignore
        Cancel
    End Enum
End Namespace
