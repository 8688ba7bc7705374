' Holds the options for one import or export run: which parts (macros, file macros, config, data,
' group) to include, the package name, zip password and the file and database paths. The name-only
' constructor passes fixed flags to the full constructor. Filename is derived from ImExportName.
' PreliminaryImportInfo pairs an id with a name.
Imports CynoDor.Project.ManagementData

Namespace ImExport.BL
    Public Class PreliminaryImportInfo
        Public Property Id As Guid
        Public Property Name As String
    End Class

    Public Class ImportSettings
        Public Sub New(exportMacros As Boolean, exportFileMacros As Boolean, exportConfig As Boolean, exportData As Boolean, exportGroup As Boolean, name As String)
            DoImExportData = exportData
            DoImExportMacros = exportMacros
            DoImExportFileMacros = exportFileMacros
            DoImExportConfig = exportConfig
            DoImExportGroup = exportGroup
            ImExportName = name
        End Sub

        Public Sub New(name As String)
            ' Turns on macros, file macros, config and group but leaves data off;
            ' DoOverwriteImExport stays False.
            Me.New(True, True, True, False, True, name)
        End Sub

        Public Property ImExportName As String

        Public Property ImportZipPassword As String

        Public Property DoImExportGroup As Boolean
        Public Property DoOverwriteImExport As Boolean

        Public Property DoImExportConfig As Boolean
        Public Property DoImExportData As Boolean
        Public Property DoImExportMacros As Boolean
        Public Property DoImExportFileMacros As Boolean

        Public Property DataFilePath As FilePath
        Public Property MacroFilePath As FilePath
        Public Property DatabasePath As DatabasePath

        Public ReadOnly Property Filename As String
            Get
                ' A name of "Survey" gives "Survey.geozip"; a Nothing name gives ".geozip", since
                ' VB string concatenation treats Nothing as empty.
                Return ImExportName + ".geozip"
            End Get
        End Property
    End Class


End Namespace
