' Holds the user's choices for one export and derives the archive name from ExportName. The public
' constructor turns on macros, file macros, config and group, but leaves table files off.
Namespace ImExport.BL
Public Class ExportSettings
    Public ReadOnly Property Filename As String
        Get
            ' Built on every read, so ExportName "Alpha" gives "Alpha.geozip" and later renames
            ' show up.
            Return Me.ExportName & ".geozip"
        End Get
    End Property

    Public Sub New(name As String)
        Me.New(True, True, True, False, True, name)
    End Sub

    Private Sub New(exportMacros As Boolean, exportFileMacros As Boolean, exportConfig As Boolean, exportData As Boolean, exportGroup As Boolean, name As String)
        Me.DoExportTabFiles = exportData
        Me.DoExportMacros = exportMacros
        Me.DoExportFileMacros = exportFileMacros
        Me.DoExportConfig = exportConfig
        Me.DoExportGroup = exportGroup
        Me.ExportName = name
    End Sub

    Public Property ExportName As String
    Public Property DoExportGroup As Boolean
    Public Property DoOverwriteExport As Boolean
    Public Property DoExportConfig As Boolean
    Public Property DoExportMacros As Boolean
    Public Property DoExportFileMacros As Boolean
    ''' <summary>
    ''' This is a field, not a property, and no constructor sets it, so it stays Nothing until
    ''' assigned.
    ''' </summary>
    Public DatafileFilter As ExportDataFileFilter
    Public Property DoExportTabFiles As Boolean
    Public Property DoExportDataFolder As Boolean
    Public Property ExportZipPassword As String
End Class
End Namespace
