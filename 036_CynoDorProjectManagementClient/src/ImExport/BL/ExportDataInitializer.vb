' Works out what an export of a Group can contain. The constructor fills paired flags once: each
' Has flag tells whether that content exists, and each DoExport flag starts equal to it.
' DataFileInfo holds one file's names, relative path and size.
Imports System.IO
Imports CynoDor.Project.ManagementData

Namespace ImExport.BL
Public Class DataFileInfo
    Public Sub New(info As FileInfo, relPath As String, isRelationFile As Boolean)
        Me.Filename = info.Name
        Me.Fullname = info.FullName
        Me.RelativePath = relPath
        Me.IsGroupRelationFile = isRelationFile
        ' Length is read once here, so Size does not follow later changes to the file.
        Me.Size = info.Length
    End Sub

    Public Property RelativePath As String
    Public Property IsGroupRelationFile As Boolean
    Public Property Filename As String
    Public Property Fullname As String
    Public Property Size As Long
End Class

Public Class ExportDataInitializer
    Public Sub New(exportGroup As Group)
        Me.GroupToExport = exportGroup
        ' GroupToExport must be set first because GetExportData reads it, and the flags are not
        ' recomputed if the group changes afterwards.
        Me.GetExportData()
    End Sub
    Private Property GroupToExport As Group
    Public Property HasDbMacros As Boolean
    Public Property DoExportDbMacros As Boolean
    Public Property HasFileMacros As Boolean
    Public Property DoExportFileMacros As Boolean
    Public Property HasConfig As Boolean
    Public Property DoExportConfig As Boolean
    Public Property HasData As Boolean
    Public Property DoExportTabFiles As Boolean
    Public Property HasOverwritableData As Boolean

    Private _dataStore As [Shared].ProjektManagementDataStoreBL
    Public ReadOnly Property DataStore As [Shared].ProjektManagementDataStoreBL
        Get
            ' Fetched on first access and kept for later reads.
            If _dataStore.IsNull Then
                _dataStore = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
            End If
            Return _dataStore
        End Get
    End Property

    Private Sub GetExportData()
        Me.HasDbMacros = Me.GroupToExport.GroupMacro.Count > 0
        ' File macros are a subset of all group macros: with 3 macros of which 1 has a FilePath,
        ' both flags become True.
        Dim embeddedFileMacros = Me.GroupToExport.GroupMacro.Where(Function(m) m.Macro.FilePath.IsNotNull)
        Me.HasFileMacros = embeddedFileMacros.Count > 0

        Me.DoExportDbMacros = Me.HasDbMacros
        Me.DoExportFileMacros = Me.HasFileMacros

        Me.HasConfig = Not Me.GroupToExport.ConfigFileName.IsEmpty
        Me.DoExportConfig = Me.HasConfig

        Me.HasOverwritableData = False 'This property may be used later e.g. to allow update of existing group with new data
        ' Only tables that are not null and have a FilePath count as data.
        Dim groupFiles = Me.GroupToExport.Table.Where(Function(t) t.IsNotNull AndAlso t.FilePath.IsNotNull)
        Me.HasData = groupFiles.Count > 0
        Me.DoExportTabFiles = Me.HasData
    End Sub

End Class

End Namespace
