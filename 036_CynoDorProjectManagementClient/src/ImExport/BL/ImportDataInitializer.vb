' Builds the starting state of an import from an Importer. For the package's group, data files,
' database path, macros and config files, it records whether the package carries them, where they
' would go, and which ones already exist on disk or in the data store. The constructor runs the
' four Init steps in a fixed order. Data must come before macros because the macro step may reuse
' the resolved data FilePath. DoImportData, DoImportDbMacros, DoImportFileMacros and
' DoImportConfig are only ever cleared here, when the package lacks that content; they are never
' set to True.
Imports System.IO
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared

Namespace ImExport.BL
    Public Class ImportDataInitializer

        ''' <summary>
        ''' Erzeugt ein neues Objekt des <see cref="ImportDataInitializer"/>
        ''' </summary>
        ''' <param name="importObject">Importierokbjekt</param>
        Public Sub New(importObject As Importer)
            Importer = importObject
            GetImportData()
            ' The password is copied only after GetImportData, so it is still unset while the Init
            ' steps run.
            ImportZipPassword = Importer.ImportZipPassword
        End Sub

        Private Property Importer As Importer
        Public Property IsImportNameExisting As Boolean
        Public Property DoImportGroup As Boolean
        Public Property ImportZipPassword As String
        Public Property HasDbMacros As Boolean
        Public Property DoImportDbMacros As Boolean
        Public Property HasOverwritableDbMacros As Boolean
        Public Property HasFileMacros As Boolean
        Public Property DoImportFileMacros As Boolean
        Public Property HasOverwritableFileMacros As Boolean
        Public Property MacroFilepath As FilePath
        Public Property DoChooseMacroFolder As Boolean
        Public Property ExistingMacros As List(Of PreliminaryImportInfo)
        ''' <summary>
        ''' True when the macro target has the same Id as the data target and either data is
        ''' imported or database macros are not; InitMacroSettings then reuses FilePath instead of
        ''' looking the path up again. During construction this class never sets DoImportData or
        ''' DoImportDbMacros to True, so there the check comes down to the Id comparison.
        ''' </summary>
        Private ReadOnly Property IsMacroFilepathEqualsToDataFilepath As Boolean
            Get
                Return (Importer.PreliminaryMacroFilePathInfo.Id = Importer.PreliminaryFilePathInfo.Id) AndAlso
                        (DoImportData OrElse Not DoImportDbMacros)
            End Get
        End Property
        Public Property HasConfig As Boolean
        Public Property FolderConfig As String
        Public Property DoImportConfig As Boolean
        Public Property HasOverwritableConfig As Boolean
        Public Property DoChooseConfigFolder As Boolean
        Private all_existingConfigs As List(Of String)
        ''' <summary>
        ''' Created on first access, so readers never get Nothing; InitConfigSettings clears and
        ''' refills it on each run.
        ''' </summary>
        Public ReadOnly Property ExistingConfigs As List(Of String)
            Get
                If all_existingConfigs.IsNull Then all_existingConfigs = New List(Of String)()
                Return all_existingConfigs
            End Get
        End Property
        Private all_existingDatas As List(Of String)
        ''' <summary>
        ''' Created on first access like ExistingConfigs; InitDataSettings clears and refills it
        ''' only when the package carries data.
        ''' </summary>
        Public ReadOnly Property ExistingDatas As List(Of String)
            Get
                If all_existingDatas.IsNull Then all_existingDatas = New List(Of String)()
                Return all_existingDatas
            End Get
        End Property
        Public Property HasData As Boolean
        Public Property FilePath As FilePath
        Public Property DbPath As DatabasePath
        Public Property DataNetworkpath As String
        Public Property MacroNetworkpath As String
        Public Property DoImportData As Boolean
        Public Property HasOverwritableData As Boolean
        Private _dataStore As ProjektManagementDataStoreBL
        Public ReadOnly Property DataStore As ProjektManagementDataStoreBL
            Get
                ' Fetched once from the application info and then cached for every later lookup in
                ' the Init steps.
                If _dataStore.IsNull Then _dataStore = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                Return _dataStore
            End Get
        End Property
        ''' <summary>
        ''' InitMacroSettings reads FilePath, which InitDataSettings sets, so the data step must run
        ''' first.
        ''' </summary>
        Private Sub GetImportData()
            InitGroupSettings()
            InitDataSettings()
            InitMacroSettings()
            InitConfigSettings()
        End Sub

        Private Sub InitGroupSettings()
            IsImportNameExisting = DoesGroupExists()
            DoImportGroup = Importer.HasGroupData
        End Sub

        ''' <summary>
        ''' True when the data store already holds a group with the package's preliminary group Id.
        ''' </summary>
        Private Function DoesGroupExists() As Boolean
            Return DataStore.GetGroup(Importer.PreliminaryGroupInfo.Id).IsNotNull()
        End Function

        Private Sub InitDataSettings()
            HasData = Importer.HasData
            If Not HasData Then DoImportData = False

            ' An empty Guid means the package names no database path, so DbPath stays Nothing.
            ' Otherwise the stored entry with that Id is used, and the server and database name
            ' pair is tried only when no entry has that Id.
            If Importer.PreliminaryDbPathInfo.Id = Guid.Empty Then
                DbPath = Nothing
            Else
                Dim db As DatabasePath = DataStore.GetDatabasePath(Importer.PreliminaryDbPathInfo.Id)
                If db.IsNotNull Then
                    DbPath = db
                Else
                    DbPath = DataStore.GetDatabasePath(Importer.ServerName, Importer.DatabaseName)
                End If
            End If

            If Importer.PreliminaryFilePathInfo.Id = Guid.Empty Then
                FilePath = Nothing
            Else
                Dim f As FilePath = DataStore.GetFilePath(Importer.PreliminaryFilePathInfo.Id)
                ' No stored file path has this Id, so the package's network path is remembered and
                ' the data store's default file path for it is used instead.
                If f.IsNull Then
                    DataNetworkpath = Importer.DataNetworkpath
                    FilePath = DataStore.GetDefaultFilepath(Importer.DataNetworkpath)
                Else
                    FilePath = f
                End If
            End If

            If HasData Then
                Dim networkpath As String = String.Empty
                If FilePath.IsNotNull Then
                    networkpath = FilePath.NetworkPath
                End If

                If Importer.IsNull Then Return
                ExistingDatas.Clear()
                ' A data file counts as existing when a file of the same name already sits in the
                ' target FilePath's network folder. With no FilePath nothing is added, so
                ' HasOverwritableData becomes False.
                For Each dataInfo In Importer.PreliminaryDataInfos
                    If FilePath.IsNotNull AndAlso
                        File.Exists(Path.Combine(networkpath, dataInfo.Name)) Then
                        ExistingDatas.Add(dataInfo.Name)
                    End If
                Next
                ' Only updated when the package carries data, so it keeps its previous value otherwise.
                HasOverwritableData = ExistingDatas.Count > 0
            End If
        End Sub

        Private Sub InitMacroSettings()
            HasDbMacros = Importer.HasMacros
            HasFileMacros = Importer.HasFileMacros

            If Not HasDbMacros Then DoImportDbMacros = False
            If Not HasFileMacros Then DoImportFileMacros = False

            ' An empty Guid means the package has no macro target, so there is no folder to offer
            ' for choosing.
            If Importer.PreliminaryMacroFilePathInfo.Id = Guid.Empty Then
                DoChooseMacroFolder = False
                MacroFilepath = Nothing
            Else
                DoChooseMacroFolder = True
                If IsMacroFilepathEqualsToDataFilepath Then
                    MacroFilepath = FilePath
                Else
                    Dim storedMacroFilepath As FilePath = DataStore.GetFilePath(Importer.PreliminaryMacroFilePathInfo.Id)

                    If storedMacroFilepath.IsNull Then
                        MacroNetworkpath = Importer.MacroNetworkpath
                        ' Falls back to the default file path of the application folder when the
                        ' macro network path has none. When it has one,
                        ' GetDefaultFilepath(MacroNetworkpath) is evaluated twice.
                        Me.MacroFilepath = If(DataStore.GetDefaultFilepath(MacroNetworkpath).IsNull,
                                               DataStore.GetDefaultFilepath(ApplicationInfo.GetInfo.AppPath),
                                               DataStore.GetDefaultFilepath(MacroNetworkpath))
                    Else
                        MacroFilepath = storedMacroFilepath
                    End If
                End If
            End If

            ' The inner join on the macro Id keeps only package macros whose Id already exists in
            ' the stored Macro table; a package macro matching two stored rows would appear twice.
            Dim preliminaryMacros = Importer.PreliminaryMacroInfos
            Dim storedMacros = DataStore.DataStore.Macro
            ' Zugriff auf all existierende Macros abschicken
            ExistingMacros = (From macro In preliminaryMacros
                              Join existing In storedMacros On macro.Id Equals existing.MacroID
                              Select macro).ToList()
            HasOverwritableDbMacros = ExistingMacros.Count > 0
        End Sub

        Private Sub InitConfigSettings()
            HasConfig = Importer.HasConfig
            ' _HasConfig is the backing field of the HasConfig auto-property, so this reads the
            ' value just assigned.
            If Not _HasConfig Then DoImportConfig = False
            ' Config files are always compared against the application folder, and no folder
            ' choice is offered.
            FolderConfig = ApplicationInfo.GetInfo.AppPath
            DoChooseConfigFolder = False
            If Importer.IsNull Then
                Return
            End If
            ExistingConfigs.Clear()
            For Each configInfo In Importer.PreliminaryConfigInfos
                If File.Exists(Path.Combine(FolderConfig, configInfo.Name)) Then
                    ExistingConfigs.Add(configInfo.Name)
                End If
            Next
            ' Becomes True as soon as one package config file name is already present in the
            ' application folder.
            HasOverwritableConfig = ExistingConfigs.Count > 0
        End Sub
    End Class
End Namespace
