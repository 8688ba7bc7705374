' Holds four dictionaries from string keys. File names map to file names and are compared ignoring
' case. Macro, table relation and table keys map to GUIDs.
Namespace ImExport.BL
Class CopyingLog

#Region "Properties"


    Public Property FilenamesChanged As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    'hier werden die IDs der Importierten Knotenelement eingetragen
    Public ReadOnly Property MacroIdsChanged As New Dictionary(Of String, Guid)
    Public ReadOnly Property TableRelationIdsChanged As New Dictionary(Of String, Guid)
    Public ReadOnly Property TableIdsChanged As New Dictionary(Of String, Guid)
#End Region

End Class
End Namespace
