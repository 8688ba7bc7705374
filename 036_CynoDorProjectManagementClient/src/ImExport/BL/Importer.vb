' Imports a zipped group export into the project management data store, or copies an already
' unpacked group under new ids. The constructors set the archive name and password, asking for the
' password in a WPF dialog when needed. Read-only properties parse the archive's root XML once
' into a cached tree and derive previews from it for the calling UI. ImportGroup applies the
' Settings overrides to that tree, extracts the files by category and then runs CreateGroup, which
' works through folder, users, metadata, tables, relations and macros. Most steps catch their own
' errors and add a line to the shared Messages list, so a finished import can still be partial.
Imports System.Windows
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Shared.Tools
Imports CynoDor.Shared.Error
Imports CynoDor.Project.ManagementData
Imports CynoDor.Extensions

Namespace ImExport.BL
''' <summary>
''' Each cache below is filled on first read and has no reset, apart from the macro file path setter
''' and ImportGroupAsCopy replacing the XML tree. One instance therefore describes one export file.
''' </summary>
Public Class Importer

  ''' <summary>
  ''' wird beim Fertigstellen des Imports aufgerufen
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Public Event Finished(sender As Importer, e As System.ComponentModel.RunWorkerCompletedEventArgs)

  ''' <summary>
  ''' Caches for the lazy properties below: Nothing means not yet computed, so each getter calls its
  ''' Get… function on first access.
  ''' </summary>
  Private _preliminaryGroupInfo As PreliminaryImportInfo
  Private _preliminaryDbPathInfo As PreliminaryDbPathInfo
  Private _preliminaryFilePathInfo As PreliminaryImportInfo
  Private _preliminaryMacroFilePathInfo As PreliminaryImportInfo
  ''' <summary>
  ''' Reads from the archive itself whether it is encrypted. When it is and no password is known,
  ''' which is always the case on a fresh instance, a modal dialog owned by the WPF main window asks
  ''' for one. That requires the UI thread. Cancelling leaves ImportZipPassword empty and sets
  ''' HasImportZipPassword to False, the only sign of a cancelled dialog.
  ''' </summary>
  Public Sub New(file As String)
    _Filename = file
    ' The emptiness test short-circuits, so Zip.UsesEncryption is only asked about a non-empty
    ' file name.
    Me.ImportZipPasswordProtected = file.IsNotEmpty AndAlso Zip.UsesEncryption(Me.Filename)
    If String.IsNullOrEmpty(Me.ImportZipPassword) AndAlso Me.ImportZipPasswordProtected Then
      Dim window As New ImportZipPwdWindow(Me.Filename)
      If window.IsNotNull Then window.Owner = Application.Current.MainWindow
      ' ShowDialog returns a nullable Boolean, and GetValueOrDefault turns Nothing into False. The
      ' password is therefore taken only on an explicit True result.
      If window.ShowDialog().GetValueOrDefault() Then
        Me.ImportZipPassword = window.ImportZipPwdvalue
      Else
        Me.HasImportZipPassword = False
      End If
    End If
  End Sub

  ''' <summary>
  ''' Takes the password from the caller without any dialog. ImportZipPasswordProtected is not
  ''' evaluated and keeps its default False.
  ''' </summary>
  Public Sub New(file As String, pwd As String)
    _Filename = file
    If String.IsNullOrEmpty(Me.ImportZipPassword) Then
      Me.ImportZipPassword = pwd
    Else
      Me.ImportZipPassword = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Passed to AddGroup for a newly created group and to CreateFolder. CreateFolder does nothing
  ''' when this is Nothing.
  ''' </summary>
  Public Property DestinationGroupFolder As GroupFolder

  ''' <summary>
  ''' Position handed to AddGroup when a new group is created. ImportGroupAsCopy resets it to
  ''' Nothing before creating the copy.
  ''' </summary>
  Public Property GroupOrder As Integer?

  Public ReadOnly Property Filename As String

  ''' <summary>
  ''' GetPreliminaryGroupInfo throws when Filename is empty, so reading this property on such an
  ''' instance raises instead of returning an empty info.
  ''' </summary>
  Public ReadOnly Property PreliminaryGroupInfo As PreliminaryImportInfo
    Get
      If _preliminaryGroupInfo.IsNull Then
        _preliminaryGroupInfo = GetPreliminaryGroupInfo()
      End If
      Return _preliminaryGroupInfo
    End Get
  End Property

  ''' <summary>
  ''' Built from the first database table of the first group in the export. Empty fields mean the
  ''' export has no group or no database table.
  ''' </summary>
  Public ReadOnly Property PreliminaryDbPathInfo As PreliminaryDbPathInfo
    Get
      If _preliminaryDbPathInfo.IsNull Then
        _preliminaryDbPathInfo = GetPreliminaryDbPathInfo()
      End If
      Return _preliminaryDbPathInfo
    End Get
  End Property

  ''' <summary>
  ''' Its Id is the data target used by HasFilePath and by UnzipFiles. The value is read from the
  ''' XML tree only once, on first access.
  ''' </summary>
  Public ReadOnly Property PreliminaryFilePathInfo As PreliminaryImportInfo
    Get
      If _preliminaryFilePathInfo.IsNull Then
        _preliminaryFilePathInfo = GetPreliminaryFilePathInfo()
      End If
      Return _preliminaryFilePathInfo
    End Get
  End Property

  ''' <summary>
  ''' Settable so a caller can replace the macro target read from the XML. UnzipFiles and
  ''' CreateMacros both resolve the macro directory from the Id of whatever is stored here.
  ''' </summary>
  Public Property PreliminaryMacroFilePathInfo As PreliminaryImportInfo
    Get
      If _preliminaryMacroFilePathInfo.IsNull Then
        _preliminaryMacroFilePathInfo = GetPreliminaryMacroFilePathInfo()
      End If
      Return _preliminaryMacroFilePathInfo
    End Get
    Set
      _preliminaryMacroFilePathInfo = Value
    End Set
  End Property

  ''' <summary>
  ''' Starts as True. Only the one-argument constructor sets it to False, and only when the password
  ''' dialog is cancelled.
  ''' </summary>
  Public Property HasImportZipPassword As Boolean = True
  ''' <summary>
  ''' Set only by the one-argument constructor, from Zip.UsesEncryption.
  ''' </summary>
  Public Property ImportZipPasswordProtected As Boolean = False

  ''' <summary>
  ''' The five Has… flags follow one pattern: Nothing means not yet read, the first read asks the
  ''' matching Get…Flag function, and the stored value is then converted to Boolean.
  ''' </summary>
  Private _hasData As Boolean?
  Public ReadOnly Property HasData As Boolean
    Get
      If _hasData Is Nothing Then
        _hasData = GetHasDataFlag()
      End If
      Return _hasData
    End Get
  End Property

  Private _hasConfig As Boolean?
  Public ReadOnly Property HasConfig As Boolean
    Get
      If _hasConfig Is Nothing Then
        _hasConfig = GetHasConfigFlag()
      End If
      Return _hasConfig
    End Get
  End Property

  Private _hasMacros As Boolean?
  Public ReadOnly Property HasMacros As Boolean
    Get
      If _hasMacros Is Nothing Then
        _hasMacros = GetHasMacrosFlag()
      End If
      Return _hasMacros
    End Get
  End Property

  Private _hasFileMacros As Boolean?
  Public ReadOnly Property HasFileMacros As Boolean
    Get
      If _hasFileMacros Is Nothing Then
        _hasFileMacros = GetHasFilemacrosFlag()
      End If
      Return _hasFileMacros
    End Get
  End Property

  Private _hasGroupData As Boolean?
  Public ReadOnly Property HasGroupData As Boolean
    Get
      If _hasGroupData Is Nothing Then
        _hasGroupData = GetHasGroupFlag()
      End If
      Return _hasGroupData
    End Get
  End Property

  Private _preliminaryDataInfos As ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
  ''' <summary>
  ''' Returns Nothing when Filename is Nothing or when the XML tree could not be found, and an empty
  ''' collection when reading failed.
  ''' </summary>
  Public ReadOnly Property PreliminaryDataInfos As ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
    Get
      If _preliminaryDataInfos.IsNull Then
        _preliminaryDataInfos = GetPreliminaryDataInfos()
      End If
      Return _preliminaryDataInfos
    End Get
  End Property

  ''' <summary>
  ''' Holds the macros of the first group only, skipping entries with an empty id.
  ''' </summary>
  Private _preliminaryMacroInfos As ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
  Public ReadOnly Property PreliminaryMacroInfos As ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
    Get
      If _preliminaryMacroInfos.IsNull Then
        _preliminaryMacroInfos = GetPreliminaryMacroInfos()
      End If
      Return _preliminaryMacroInfos
    End Get
  End Property

  ''' <summary>
  ''' Holds at most one entry, the configuration file name of the first group, with an empty id.
  ''' </summary>
  Private _configFileList As ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
  Public ReadOnly Property PreliminaryConfigInfos As ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
    Get
      If _configFileList.IsNull Then
        _configFileList = GetPreliminaryConfigInfos()
      End If
      Return _configFileList
    End Get
  End Property

  ''' <summary>
  ''' Assigned only at the end of CreateTables when no exception occurred, so it stays Nothing after
  ''' a failed or skipped table import.
  ''' </summary>
  Private _importedGroup As Group
  Public ReadOnly Property ImportedGroup As Group
    Get
      Return _importedGroup
    End Get
  End Property

  ''' <summary>
  ''' Used for reading the root XML and for extraction. It must be set before DataFromXml is first
  ''' read, because the parsed tree is cached.
  ''' </summary>
  Public Property ImportZipPassword As String

  ''' <summary>
  ''' Needs at least one group in the export; GroupXmlTree returns Nothing otherwise.
  ''' </summary>
  Public ReadOnly Property DataNetworkpath As String
    Get
      Return GroupXmlTree.ImportNetworkpath
    End Get
  End Property

  Public ReadOnly Property MacroNetworkpath As String
    Get
      Return GroupXmlTree.ImportMacroNetworkpath
    End Get
  End Property

  ''' <summary>
  ''' The ?. yields Nothing when the group has no database table.
  ''' </summary>
  Public ReadOnly Property ServerName As String
    Get
      Return FirstDatabaseTable?.ServerName
    End Get
  End Property

  Public ReadOnly Property DatabaseName As String
    Get
      Return FirstDatabaseTable?.DatabaseName
    End Get
  End Property

  ''' <summary>
  ''' Worked example: an empty GeoZipVersion gives 1.0, which is below 1.1, so TblLinkData takes the
  ''' older column branch. "1.2" gives 1.2, and the spatial flag, NetType and Index are read from
  ''' the XML. A malformed value makes the Version constructor throw.
  ''' </summary>
  Public ReadOnly Property ImportGeoZipVersion As Version
    Get
      Return If(String.IsNullOrEmpty(Me.DataFromXml.GeoZipVersion), New Version("1.0"), New Version(Me.DataFromXml.GeoZipVersion))
    End Get
  End Property


  Private _messages As List(Of String)
  ''' <summary>
  ''' Created on demand and never cleared. Every step adds its user-facing German text here,
  ''' including failures swallowed by catch blocks, so the list is the caller's only view of a
  ''' partial import.
  ''' </summary>
  Public ReadOnly Property Messages As List(Of String)
    Get
      If _messages.IsNull Then
        _messages = New List(Of String)
      End If
      Return _messages
    End Get
  End Property

  ''' <summary>
  ''' Must be assigned before ImportGroup or ImportGroupAsCopy: both dereference it without a check,
  ''' directly or through CreateGroup.
  ''' </summary>
  Public Property Settings As ImportSettings

  Private _dataFromXml As CynoDor.Project.Management.Client.ImExport.Xml.CynoDorData
  ''' <summary>
  ''' A Nothing result from GetXmlTree is not cached: the IsNull test stays true, so the archive is
  ''' opened again on every access until a tree is found.
  ''' </summary>
  Private ReadOnly Property DataFromXml() As CynoDor.Project.Management.Client.ImExport.Xml.CynoDorData
    Get
      If _dataFromXml.IsNull Then
        _dataFromXml = GetXmlTree()
      End If
      Return _dataFromXml
    End Get
  End Property

  ''' <summary>
  ''' Only the first group of the export is used here. GetPreliminaryDataInfos is the one reader
  ''' that walks all groups.
  ''' </summary>
  Private ReadOnly Property GroupXmlTree As CynoDor.Project.Management.Client.ImExport.Xml.Group
    Get
      If Me.DataFromXml.Groups.GroupList.Count = 0 Then
        Return Nothing
      Else
        Return Me.DataFromXml.Groups.GroupList(0)
      End If
    End Get
  End Property

  Private _HasDbPath As Boolean?
  Public ReadOnly Property HasDbPath As Boolean
    Get
      If _HasDbPath Is Nothing Then
        ' True when any table of the first group carries a database path id. The result is cached
        ' even if Settings later change the tables.
        _HasDbPath = GroupXmlTree.Tables.Tables.Where(Function(t) t.DatabasepathID <> Guid.Empty).Any
      End If
      Return _HasDbPath
    End Get
  End Property

  ''' <summary>
  ''' Needs the first group to name a data file path with a non-empty id.
  ''' </summary>
  Public ReadOnly Property HasFilePath As Boolean
    Get
      Return PreliminaryFilePathInfo.IsNotNull AndAlso PreliminaryFilePathInfo.Id <> Guid.Empty
    End Get
  End Property

  ''' <summary>
  ''' A new BackgroundWorker is created for each call. ImportGroup then runs on a pool thread, and
  ''' any exception it throws arrives in e.Error of Finished instead of being thrown here.
  ''' RunWorkerCompleted is raised on the synchronization context that was current at start, which
  ''' is the UI thread when called from WPF.
  ''' </summary>
  Public Sub ImportGroupAsync()
    Dim worker = New System.ComponentModel.BackgroundWorker
    AddHandler worker.DoWork, AddressOf Worker_Import
    AddHandler worker.RunWorkerCompleted, AddressOf Worker_ImportCompleted
    worker.RunWorkerAsync()
  End Sub

  ''' <summary>
  ''' The order is fixed: first the Settings overrides are written into the XML tree, then files are
  ''' extracted, then database rows are written. Extracted files stay on disk even when CreateGroup
  ''' fails and returns Nothing.
  ''' </summary>
  Public Sub ImportGroup()
    Try
      If Not Me.Filename.IsEmpty Then
        With Me.Settings
          'Daten verändern
          If Me.Settings.DataFilePath.IsNotNull Then
            ' Changing the tree here alters the destinationFilepathId that CreateGroup hands to
            ' CreateTables. PreliminaryFilePathInfo reads the tree only on its first access, so
            ' whether it reflects this override depends on whether it was read before this point.
            Me.GroupXmlTree.ImportFilePath = .DataFilePath.FilePathID
            Me.GroupXmlTree.ImportFilepathname = .DataFilePath.Name
          End If
          If Me.Settings.MacroFilePath.IsNotNull Then
            Me.GroupXmlTree.ImportMacroFilePath = .MacroFilePath.FilePathID
            Me.GroupXmlTree.ImportMacroFilepathname = .MacroFilePath.Name
          End If
          If Me.Settings.DatabasePath.IsNotNull Then
            ' Every table of the first group gets the selected path before CreateGroup reads
            ' FirstDatabaseTable.
            For Each tbl In Me.GroupXmlTree.Tables.Tables
              tbl.Set(Me.Settings.DatabasePath)
            Next
          End If
        End With
        ' The returned collection lists every planned entry. CreateGroup and CreateTables use it
        ' to warn about configuration and data files that were not part of the extraction.
        Dim filesToUnzip = UnzipFiles()
        ' With DoImExportGroup off, only files are extracted and no database rows are written.
        If Me.Settings.DoImExportGroup Then
          CreateGroup(False, filesToUnzip)
        End If
      Else
        ' Raised inside the Try and rethrown unchanged, so the caller sees this exception, or
        ' Finished carries it in e.Error.
        Throw New Exception("Kein Dateiname gesetzt")
      End If
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Copies a group whose files already lie on disk. It replaces the cached XML tree with groupXml,
  ''' points the data target at filePath, makes renamed copies of the files with their renames
  ''' recorded in log, and then creates the group in copy mode, where every row gets a new id.
  ''' </summary>
  Friend Function ImportGroupAsCopy(files As Zip.Entry4ZipCollection, filePath As FilePath, dataDirectory As IO.DirectoryInfo, groupXml As CynoDor.Project.Management.Client.ImExport.Xml.CynoDorData, log As CopyingLog) As Group
    Try
      ' Replacing the backing field directly means GroupXmlTree and all later readers use the
      ' passed tree. Preliminary infos cached earlier are not rebuilt.
      Me._dataFromXml = groupXml
      Me.GroupXmlTree.ImportFilePath = filePath.FilePathID
      Me.GroupXmlTree.ImportFilepathname = filePath.Name
      ' FilenamesChanged maps each original relative file name to the name of its copy.
      ' CreateGroup, CreateTables and CreateMacros consult it to point rows at the copies.
      log.FilenamesChanged = CopyFiles(files, filePath, dataDirectory)
      Me.GroupOrder = Nothing
      Return CreateGroup(True, files, log)
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Each entry pairs an existing file (SourceName) with a directory in archive layout
  ''' (TargetName). Data entries are copied beneath dataDirectory, mirroring their sub path. Entries
  ''' under lib/ are skipped, and all others get a numbered copy beside the source. The dictionary
  ''' compares keys case-insensitively, and Add throws on a duplicate key, which aborts the whole
  ''' copy.
  ''' </summary>
  Private Function CopyFiles(files As Zip.Entry4ZipCollection, filePath As FilePath, dataDirectory As IO.DirectoryInfo) As Dictionary(Of String, String)
    Dim copiedFilenames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    For Each entry In files.Values
      Dim hop As KeyValuePair(Of String, String) = Nothing
      ' Normalised to forward slashes so "Data\sub" and "Data/sub" pass the same prefix tests.
      Dim targetDir = entry.TargetName.Replace("\", "/")
      Dim sourceFilename = IO.Path.GetFileName(entry.SourceName)
      ' Matches "Data" itself or anything under "Data/", but not a name such as "DataX".
      If targetDir = "Data" Or targetDir.StartsWithIC("Data/") Then
        ' Example: dataDirectory "C:\proj\d" and TargetName "Data\sub" give "C:\proj\d" & "\sub",
        ' normalised to "C:/proj/d/sub".
        Dim targetDataDirectory = (dataDirectory.FullName & entry.TargetName.Substring("Data".Length)).Replace("\", "/")
        ' Both sides are slash-normalised before comparing, so a file already in its target
        ' directory is recognised.
        If IO.Path.GetDirectoryName(entry.SourceName).Replace("\", "/") = targetDataDirectory Then 'Die Datei muss nicht kopiert werden
          ' A file cannot be copied onto itself, so a numbered copy is placed next to it instead.
          hop = CopyInSameDirectory(entry)
        Else
          Dim directory = New IO.DirectoryInfo(targetDataDirectory)
          If Not directory.Exists Then
            directory.Create()
          End If
          Dim filepathname = IO.Path.Combine(targetDataDirectory, sourceFilename)
          'Die Daten werden an dem richtigen Speicherort erwartet, also müssen sie dort auch hin kopiert werden, selbst wenn eine andere Datei mit diesem Namen vorhanden ist
          IO.File.Copy(entry.SourceName, filepathname, True)
          ' When the data directory is the file path's root, the table's relative name stays valid
          ' and no rename is recorded.
          If dataDirectory.FullName = filePath.NetworkPath Then
            hop = Nothing
          Else
            'hier muss die entry.TargetName verwendet werden, gemäß der Reorder-Funktionalität
            Dim relativeFilepath = IO.Path.Combine(entry.TargetName, sourceFilename).Substring("Data\".Length)
            ' dataDirectory must lie inside filePath.NetworkPath, otherwise Substring throws.
            ' Example: NetworkPath "\\srv\data", dataDirectory "\\srv\data\proj", TargetName
            ' "Data\sub", file "a.shp". The relative path is "sub\a.shp" and the recorded rename
            ' is "sub\a.shp" to "proj\sub\a.shp".
            Dim reorderedFilepathname As String
            ' The prefix is cut with or without the extra separator, depending on whether
            ' NetworkPath already ends in one.
            If filePath.NetworkPath.EndsWith("\") Then
              reorderedFilepathname = IO.Path.Combine(dataDirectory.FullName.Substring(filePath.NetworkPath.Length), relativeFilepath)
            Else
              reorderedFilepathname = IO.Path.Combine(dataDirectory.FullName.Substring(filePath.NetworkPath.Length + 1), relativeFilepath)
            End If
            hop = New KeyValuePair(Of String, String)(relativeFilepath, reorderedFilepathname)
          End If
        End If
      ElseIf targetDir.StartsWithIC("gcf/") Then
        ' Configuration entries under gcf/ keep their directory and only receive a free numbered
        ' name.
        hop = CopyInSameDirectory(entry)
      ElseIf targetDir.ContainsIC("lib/") Then
        ' Library entries are neither copied nor recorded.
        Continue For
      ElseIf Not targetDir.StartsWithIC("gcf/") And Gcf.FileIsConfigFile(entry.SourceName) Then
        '<targetDir> = "gcf" wurde entfernt, alle config-Dateien werden relativ zur exe gehalten, um das Laden auf dem Server zu gewährleisten
        hop = CopyInSameDirectory(entry)
      ElseIf Not targetDir.StartsWithIC("gcf/") And IsEqual(IO.Path.GetExtension(entry.SourceName), ".dll", True) Then
        hop = CopyInSameDirectory(entry)
      Else
        ' Anything else, including configuration files and DLLs outside gcf/, gets the same
        ' numbered copy beside its source.
        hop = CopyInSameDirectory(entry)
      End If
      ' A KeyValuePair left at its default has a Nothing key. Branches that record no rename are
      ' therefore skipped here.
      If hop.Key.IsNotNull Then
        copiedFilenames.Add(hop.Key, hop.Value)
      End If
    Next
    Return copiedFilenames
  End Function

  ''' <summary>
  ''' Example: source "C:\x\proj.gcf" with TargetName "gcf" probes "C:\x\proj (1).gcf", "C:\x\proj
  ''' (2).gcf" and so on. It copies to the first free name and returns "gcf\proj.gcf" mapped to
  ''' "gcf\proj (1).gcf". The copy does not overwrite, so a file created after the probe makes
  ''' File.Copy throw.
  ''' </summary>
  Private Function CopyInSameDirectory(entry As Zip.Entry4Zip) As KeyValuePair(Of String, String)
    Dim baseName = IO.Path.GetFileNameWithoutExtension(entry.SourceName)
    Dim directory = IO.Path.GetDirectoryName(entry.SourceName)
    Dim extension = IO.Path.GetExtension(entry.SourceName)
    ' " ({0})" is passed as an argument, so the placeholder survives this Format and is filled by
    ' GetNextFreeFileName. A path containing braces makes that second Format throw.
    Dim suffixFormat = String.Format("{0}{1}{2}", IO.Path.Combine(directory, baseName), " ({0})", extension)
    Dim filepathname = GetNextFreeFileName(suffixFormat)
    IO.File.Copy(entry.SourceName, filepathname)
    'das Format des Eintrags für imports.xml
    Return New KeyValuePair(Of String, String)(IO.Path.Combine(entry.TargetName, IO.Path.GetFileName(entry.SourceName)), IO.Path.Combine(entry.TargetName, IO.Path.GetFileName(filepathname)))
  End Function

  ''' <summary>
  ''' Probes counters 1, 2, 3 and so on and returns the first name with no existing file. The check
  ''' and the later copy are separate steps, so the name is free only at check time.
  ''' </summary>
  Private Function GetNextFreeFileName(suffixFormat As String) As String
    Dim filepathname As String = ""
    For i As Integer = 1 To Integer.MaxValue
      filepathname = String.Format(suffixFormat, i.ToString())
      If Not IO.File.Exists(filepathname) Then
        Exit For
      End If
    Next
    Return filepathname
  End Function

  ''' <summary>
  ''' Looks up the data and macro target directories in the store from the cached preliminary ids,
  ''' sorts each archive entry into data, configuration or macro files, and extracts everything in
  ''' one call. Entries skipped by settings, missing targets or read-only files never reach the
  ''' collection. Each failed extraction becomes a message.
  ''' </summary>
  Private Function UnzipFiles() As Zip.Entry4ZipCollection
    Dim dbpath As String
    Dim macropath As String
    ' The store is disposed before the loop, and only the two network paths are kept. A path is
    ' Nothing when its id has no row, and the matching entries are then not extracted.
    Using pmd = ApplicationInfo.GetInfo.ProjektManagementDataStore
      dbpath = (From t In pmd.FilePath Where t.FilePathID = Me.PreliminaryFilePathInfo.Id).Select(Function(t) t.NetworkPath).FirstOrDefault
      macropath = (From t In pmd.FilePath Where t.FilePathID = Me.PreliminaryMacroFilePathInfo.Id).Select(Function(t) t.NetworkPath).FirstOrDefault
    End Using

    Dim filesToUnzip As New Zip.Entry4ZipCollection
    ' Branch order decides the category. "Data/lib/a.shp" is still data because the Data/ test
    ' runs first. "lib/" is matched anywhere in the name, not only at the start.
    For Each entry In Zip.GetAllFilenames(Me.Filename)
      If entry.StartsWithIC("Data/") Then
        AddUnzipDataFile(entry, filesToUnzip, dbpath)
      ElseIf entry.StartsWithIC("gcf/") Then
        AddUnzipConfigFile(entry, filesToUnzip)
      ElseIf InStr(entry, "lib/") > 0 Then
        Continue For
      ElseIf Not entry.StartsWithIC("gcf/") AndAlso Gcf.FileIsConfigFile(entry) Then
        '<targetDir> = "gcf" wurde entfernt, alle config-Dateien werden relativ zur exe gehalten, um das Laden auf dem Server zu gewährleisten
        AddUnzipConfigFile(entry, filesToUnzip)
      ElseIf Not entry.StartsWithIC("gcf/") AndAlso IsEqual(IO.Path.GetExtension(entry), ".dll", True) Then
        'alle dlls, die nicht in gcf-Dateien gespeichert sind, wie z.B. csemutex.dll werden den Konfigdateien zu geordnet, alle dlls in gcf.-Dateien kommen automatisch mit der gcf-Datei
        AddUnzipConfigFile(entry, filesToUnzip)
      Else
        ' Every remaining entry is a macro file and keeps its relative path below the macro
        ' directory. For example "scripts/a.py" goes below macropath as "scripts/a.py".
        AddUnzipMacroFile(entry, filesToUnzip, macropath)
      End If
    Next

    If filesToUnzip.Count > 0 Then
      ' Each item of the outcome names an entry that could not be extracted. Those entries stay in
      ' the returned collection all the same.
      Dim outcome = Zip.ExtractFiles(Me.Filename, filesToUnzip, Me.ImportZipPassword, True, False)
      For Each x In outcome
        Me.Messages.Add($"Die Datei {x.Highlight} konnte nicht extrahiert werden.")
      Next
    End If

    Return filesToUnzip
  End Function


  ''' <summary>
  ''' Example: entry "Data/sub/a.shp" with target "\\srv\data" gives "\\srv\data/sub/a.shp". After
  ''' the backslash replacement this is "//srv/data/sub/a.shp". Nothing is added when DoImExportData
  ''' is off or no target path was found.
  ''' </summary>
  Private Sub AddUnzipDataFile(entry As String, filesToUnzip As Zip.Entry4ZipCollection, dataimportfilepath As String)
    If Me.Settings.DoImExportData AndAlso dataimportfilepath.IsNotNull Then
      AddUnzipFile(entry, (dataimportfilepath & entry.Substring("Data".Length)).Replace("\", "/"), filesToUnzip)
    End If
  End Sub

  ''' <summary>
  ''' Configuration entries keep their archive-relative path below the file path registered as
  ''' "Programmpfad". For example "gcf/x.gcf" goes to that directory plus "gcf/x.gcf".
  ''' </summary>
  Private Sub AddUnzipConfigFile(entry As String, filesToUnzip As Zip.Entry4ZipCollection)
    If Me.Settings.DoImExportConfig Then
      Dim path = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetFilePath("Programmpfad").NetworkPath.ToString
      If path IsNot Nothing Then
        AddUnzipFile(entry, IO.Path.Combine(path, entry), filesToUnzip)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Skipped when DoImExportFileMacros is off or the macro directory could not be resolved.
  ''' </summary>
  Private Sub AddUnzipMacroFile(entry As String, filesToUnzip As Zip.Entry4ZipCollection, dataImportMacroFilepath As String)
    If Me.Settings.DoImExportFileMacros Then
      If dataImportMacroFilepath.IsNotNull Then
        AddUnzipFile(entry, IO.Path.Combine(dataImportMacroFilepath, entry), filesToUnzip)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Absolute, drive-qualified or parent-climbing entry names are refused with a message, so no
  ''' destination is built from them. An existing destination is overwritten only when it is not
  ''' read-only.
  ''' </summary>
  Private Sub AddUnzipFile(entry As String, destFileName As String, filesToUnzip As Zip.Entry4ZipCollection)
    If Not IsRelativeEntryName(entry) Then
      Me.Messages.Add($"Die Datei {entry.Highlight} konnte nicht extrahiert werden.")
      Return
    End If
    ' Permission here only means that the existing file is not flagged read-only.
    If IO.File.Exists(destFileName) Then
      If CheckPermission(destFileName) Then
        filesToUnzip.AddFile(entry, destFileName)
      Else
        Me.Messages.Add($"Die Datei {entry.Highlight} konnte nicht überschrieben werden.")
      End If
    Else
      filesToUnzip.AddFile(entry, destFileName)
    End If
  End Sub

  ''' <summary>
  ''' Examples: "Data/a.shp" is accepted; "/x", "\x" and "C:x" are refused. "a/../b" is refused,
  ''' while "a..b/c" passes, because only whole segments equal to ".." count.
  ''' </summary>
  Private Function IsRelativeEntryName(entry As String) As Boolean
    If String.IsNullOrEmpty(entry) Then Return False
    If entry.StartsWith("/") OrElse entry.StartsWith("\") OrElse entry.Contains(":") Then Return False
    Return Not entry.Split("/"c, "\"c).Any(Function(part) part = "..")
  End Function

  Private Function CheckPermission(file As String) As Boolean
    Dim fi As New IO.FileInfo(file)
    Return Not fi.IsReadOnly
  End Function

  ''' <summary>
  ''' Shifts every group at or after gorder up by one to free that slot. For example, orders 0, 1, 2
  ''' with gorder 1 become 0, 2, 3. The changes are only tracked in the context and persist with the
  ''' caller's next SaveChanges. Errors are logged and turned into a message.
  ''' </summary>
  Private Sub UpdateGroupOrder(context As CynoDor_ProjektManagementDataStore, gorder As Integer)
    Try
      Dim grouplist = (From m In context.Group Where m.Order >= gorder Select m).ToList
      If grouplist.Count > 0 Then
        For Each m In grouplist
          m.Order += 1
        Next
      End If
    Catch ex As Exception
      Fehler.Protocol.Write(ex)
      Me.Messages.Add("Die Gruppensortierung konnte nicht aktualisiert werden.")
    End Try
  End Sub

  ''' <summary>
  ''' The stream is rewound first because it may already have been read. Any deserialisation error
  ''' yields an empty CynoDorData instead of an exception.
  ''' </summary>
  Private Function GetXmlTree(s As IO.Stream) As CynoDor.Project.Management.Client.ImExport.Xml.CynoDorData
    Try
      s.Position = 0
      Dim xser = New System.Xml.Serialization.XmlSerializer(GetType(CynoDor.Project.Management.Client.ImExport.Xml.CynoDorData))
      Return DirectCast(xser.Deserialize(s), CynoDor.Project.Management.Client.ImExport.Xml.CynoDorData)
    Catch ex As Exception
      Fehler.Protocol.Write(New Exception("GetXmlTree", ex))
      ' The empty tree returned below is not Nothing, so DataFromXml caches it and later reads see
      ' empty data instead of retrying.
      Me.Messages.Add("Die Exportdatei konnte nicht gelesen werden.")
      Return New Xml.CynoDorData
    End Try
  End Function

  ''' <summary>
  ''' Takes the first .xml file at the archive root; GetDirectoryName returns an empty string for a
  ''' name without a directory. Returns Nothing when Filename is empty or there is no such file. Any
  ''' read or extraction failure becomes a new exception naming the archive.
  ''' </summary>
  Private Function GetXmlTree() As CynoDor.Project.Management.Client.ImExport.Xml.CynoDorData
    If Me.Filename.IsEmpty Then
      Return Nothing
    Else
      Try
        Dim xmlFilename = Zip.GetFilenames(Me.Filename, Function(x) IO.Path.GetExtension(x) = ".xml" And IO.Path.GetDirectoryName(x) = "").FirstOrDefault
        If xmlFilename.IsEmpty Then
          Return Nothing
        End If
        Return GetXmlTree(Zip.ExtractAsStream(Me.Filename, xmlFilename, Me.ImportZipPassword))
      Catch ex As Exception
        Throw New Exception($"Die Datei {Me.Filename.Highlight} konnte nicht gelesen werden!")
      End Try
    End If
  End Function
  
  ''' <summary>
  ''' Any failure becomes a message plus a protocol entry, and the result is False. An empty but
  ''' non-Nothing Filename gets past the check: DataFromXml is then Nothing, the property access
  ''' throws, and the catch gives False.
  ''' </summary>
  Private Function GetHasDataFlag() As Boolean
    If Me.Filename IsNot Nothing Then
      Try
        Return Me.DataFromXml.HasData
      Catch ex As Exception
        Me.Messages.Add("Die Konfiguration konnte nicht ermittelt werden.")
        Fehler.Protocol.Write(New Exception("GetHasDataFlag", ex))
      End Try
    End If
    Return False
  End Function

  ''' <summary>
  ''' Uses the same message text as the other flag readers, so only the protocol entry tells which
  ''' flag failed.
  ''' </summary>
  Private Function GetHasConfigFlag() As Boolean
    If Me.Filename IsNot Nothing Then
      Try
        Return Me.DataFromXml.HasConfig
      Catch ex As Exception
        Me.Messages.Add("Die Konfiguration konnte nicht ermittelt werden.")
        Fehler.Protocol.Write(New Exception("GetHasConfigFlag", ex))
      End Try
    End If
    Return False
    
  End Function

  ''' <summary>
  ''' Same handling as the other flag readers: any exception gives False and a message.
  ''' </summary>
  Private Function GetHasMacrosFlag() As Boolean
    If Me.Filename IsNot Nothing Then
      Try
        Return Me.DataFromXml.HasMacros
      Catch ex As Exception
        Me.Messages.Add("Die Konfiguration konnte nicht ermittelt werden.")
        Fehler.Protocol.Write(New Exception("GetHasMacrosFlag", ex))
      End Try
    End If
    Return False
  End Function

  ''' <summary>
  ''' Reads HasFileMacros from the cached tree; a failure gives False and a message.
  ''' </summary>
  Private Function GetHasFilemacrosFlag() As Boolean
    If Me.Filename IsNot Nothing Then
      Try
        Return Me.DataFromXml.HasFileMacros
      Catch ex As Exception
        Me.Messages.Add("Die Konfiguration konnte nicht ermittelt werden.")
        Fehler.Protocol.Write(New Exception("GetHasFilemacrosFlag", ex))
      End Try
    End If
    Return False
  End Function

  ''' <summary>
  ''' Reads HasGroup from the cached tree; a failure gives False and a message.
  ''' </summary>
  Private Function GetHasGroupFlag() As Boolean
    If Me.Filename IsNot Nothing Then
      Try
        Return Me.DataFromXml.HasGroup
      Catch ex As Exception
        Me.Messages.Add("Die Konfiguration konnte nicht ermittelt werden.")
        Fehler.Protocol.Write(New Exception("GetHasGroupFlag", ex))
      End Try
    End If
    Return False
  End Function
  ''' <summary>
  ''' Dereferences GroupXmlTree directly, so it throws when the export contains no group.
  ''' </summary>
  Public ReadOnly Property FirstDatabaseTable As CynoDor.Project.Management.Client.ImExport.Xml.Table
    Get
      Return Me.GroupXmlTree.FirstDatabaseTable
    End Get
  End Property

  ''' <summary>
  ''' Returns an empty info when there is no file name, no group or no database table. Unlike the
  ''' flag readers, read errors are wrapped and rethrown. The returned info includes the user name
  ''' and password stored in the export.
  ''' </summary>
  Private Function GetPreliminaryDbPathInfo() As PreliminaryDbPathInfo
    Dim result As New PreliminaryDbPathInfo
    If Me.Filename IsNot Nothing Then
      Try
        If Me.GroupXmlTree.IsNotNull AndAlso Me.FirstDatabaseTable.IsNotNull Then
          result.Id = Me.FirstDatabaseTable.DatabasepathID
          result.Name = Me.FirstDatabaseTable.DbName
          result.ServerName = Me.FirstDatabaseTable.ServerName
          result.DatabaseName = Me.FirstDatabaseTable.DatabaseName
          result.DSN = Me.FirstDatabaseTable.DSN
          result.UserName = Me.FirstDatabaseTable.UserName
          result.Password = Me.FirstDatabaseTable.Password
          result.Type = Me.FirstDatabaseTable.Type
          result.MetaData = Me.FirstDatabaseTable.MetaData
        End If
        Return result
      Catch ex As Exception
        Throw New Exception($"Die Exportdatei konnte nicht gelesen werden.", ex)
      End Try
    Else
      Return result
    End If
  End Function

  ''' <summary>
  ''' Empty info unless the first group names a file path with a non-empty id. Read errors are
  ''' wrapped and rethrown.
  ''' </summary>
  Private Function GetPreliminaryFilePathInfo() As PreliminaryImportInfo
    Dim result As New PreliminaryImportInfo
    If Me.Filename IsNot Nothing Then
      Try
        If Me.GroupXmlTree.IsNotNull AndAlso Me.GroupXmlTree.ImportFilePath <> Guid.Empty Then 'Target-Verzeichnis, also DB-Verzeichnis, Feld nicht leer und nicht root oder leer
          result.Id = Me.GroupXmlTree.ImportFilePath
          result.Name = Me.GroupXmlTree.ImportFilepathname
        End If
        Return result
      Catch ex As Exception
        Throw New Exception($"Die Exportdatei konnte nicht gelesen werden.", ex)
      End Try
    Else
      Return result
    End If
  End Function
  ''' <summary>
  ''' An empty file name raises at once. Errors while reading the tree only add a message, and the
  ''' possibly empty info is returned.
  ''' </summary>
  Private Function GetPreliminaryGroupInfo() As PreliminaryImportInfo
    Dim result As New PreliminaryImportInfo
    If Me.Filename.IsEmpty Then
      Throw New Exception("Der Name der Importdatei war nicht gesetzt.")
    End If
    If Me.Filename IsNot Nothing Then
      Try
        If Me.GroupXmlTree.IsNotNull AndAlso Me.GroupXmlTree.GroupId <> Guid.Empty Then
          result.Id = Me.GroupXmlTree.GroupId
          result.Name = Me.GroupXmlTree.Name
        End If
        Return result
      Catch ex As Exception
        Me.Messages.Add("Die zu importierende Gruppe konnt nicht ermittelt werden.")
        Fehler.Protocol.Write(New Exception("GetPreliminaryGroupInfo", ex))
      End Try
    End If
    Return result
  End Function

  ''' <summary>
  ''' Example: ImportMacroFilepathname "\\srv\macros" gives the name "macros". Names longer than 50
  ''' characters are cut to their first 50. Errors add a message and return the info as filled so
  ''' far.
  ''' </summary>
  Private Function GetPreliminaryMacroFilePathInfo() As PreliminaryImportInfo
    Dim result As New PreliminaryImportInfo
    If Me.Filename IsNot Nothing Then
      Try
        If Me.GroupXmlTree.IsNotNull AndAlso Me.GroupXmlTree.ImportMacroFilePath <> Guid.Empty Then 'Target-Verzeichnis, also Macro-Verzeichnis, Feld nicht leer und nicht root oder leer
          result.Id = Me.GroupXmlTree.ImportMacroFilePath
          result.Name = IO.Path.GetFileName(Me.GroupXmlTree.ImportMacroFilepathname)
          If result.Name.Length > 50 Then
            result.Name = result.Name.Substring(0, 50)
          End If
        End If
        Return result
      Catch ex As Exception
        Me.Messages.Add("Die Dateifunktionen konnten nicht ermittelt werden.")
        Fehler.Protocol.Write(New Exception("GetPreliminaryMacroFilePathInfo", ex))
        Return result
      End Try
    Else
      Return result
    End If
  End Function

  ''' <summary>
  ''' Walks all groups, not just the first, and lists tables that have a file name and a non-empty
  ''' id. An id that is not a valid Guid throws, which gives an empty collection plus a message.
  ''' </summary>
  Private Function GetPreliminaryDataInfos() As ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
    If Me.Filename IsNot Nothing Then
      Dim result As New ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
      Try
        Dim data = Me.DataFromXml
        If data IsNot Nothing Then
          For Each grp In data.Groups.GroupList
            For Each tbl In grp.Tables.Tables
              If tbl.FileName IsNot Nothing Then
                Dim item As New PreliminaryImportInfo
                If Not New Guid(tbl.Id) = Guid.Empty Then
                  item.Id = New Guid(tbl.Id)
                  item.Name = tbl.FileName
                  result.Add(item)
                End If
              End If
            Next
          Next
          Return result
        End If
      Catch ex As Exception
        Me.Messages.Add("Die Tabellendateien konnten nicht ermittelt werden.")
        Fehler.Protocol.Write(New Exception("GetDataFileList", ex))
        Return New ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
      End Try
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Lists the macros of the first group with a non-empty id, named by their relative path. A
  ''' malformed id makes the whole list empty and adds a message.
  ''' </summary>
  Private Function GetPreliminaryMacroInfos() As ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
    If Me.Filename IsNot Nothing Then
      Dim result As New ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
      Try
        If Me.GroupXmlTree.IsNotNull AndAlso Me.GroupXmlTree.Macros.IsNotNull Then
          For Each gmacro In Me.GroupXmlTree.Macros.Macros
            Dim item As New PreliminaryImportInfo
            If gmacro.Id <> Guid.Empty.ToString Then
              item.Id = New Guid(gmacro.Id)
              item.Name = gmacro.Relativepath
              result.Add(item)
            End If
          Next
        End If
        Return result
      Catch ex As Exception
        Me.Messages.Add("Die Funktionen konnten nicht ermittelt werden.")
        Fehler.Protocol.Write(New Exception("GetPreliminaryMacroInfos", ex))
        Return New ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
      End Try
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Errors add a message and still return the collection, which is then empty.
  ''' </summary>
  Private Function GetPreliminaryConfigInfos() As ObjectModel.ObservableCollection(Of PreliminaryImportInfo)
    If Me.Filename IsNot Nothing Then
      Dim result As New ObjectModel.ObservableCollection(Of PreliminaryImportInfo)

      Try
        If Me.GroupXmlTree.IsNotNull AndAlso Not Me.GroupXmlTree.Configuration.IsEmpty Then
          Dim tmp As New PreliminaryImportInfo With {
            .Id = Guid.Empty,
            .Name = Me.GroupXmlTree.Configuration
            }
          result.Add(tmp)
        End If
      Catch ex As Exception
        Me.Messages.Add("Die Konfiguration konnte nicht ermittelt werden.")
        Fehler.Protocol.Write(New Exception("GetPreliminaryConfigInfos", ex))
      End Try
      Return result
    Else
      Return Nothing
    End If
  End Function
  ''' <summary>
  ''' Normal import path: starts with a fresh CopyingLog, so no renames or id changes apply.
  ''' </summary>
  Private Function CreateGroup(createCopy As Boolean, files As Zip.Entry4ZipCollection) As Group
    Dim log = New CopyingLog
    Return CreateGroup(createCopy, files, log)
  End Function
  ''' <summary>
  ''' Finds or creates the group, saves it, then adds folder, user groups, users, metadata, module
  ''' configurations and tables on the same context and saves again. Each child step catches its own
  ''' errors, so a group can be stored with some children missing. Any error that does reach the
  ''' outer handler gives Nothing and a message.
  ''' </summary>
  Private Function CreateGroup(createCopy As Boolean, files As Zip.Entry4ZipCollection, log As CopyingLog) As Group
    Try
      Using dm = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
        'Create new Group
        Dim gid As Guid = If(createCopy, Guid.NewGuid, Me.GroupXmlTree.GroupId)
        Dim newGroup = (From m In dm.DataStore.Group Where m.GroupID = gid).FirstOrDefault
        If newGroup Is Nothing Then
          Dim name As String
          If createCopy Then
            ' Only copies need a new name. GetNextFreeName gets the same " ({0})" suffix form that
            ' CopyInSameDirectory uses for files.
            name = ProjektManagementDataStoreBL.GetNextFreeName(Me.GroupXmlTree.Name, Function(s) dm.GroupExists(s), " ({0})")
          Else
            name = Me.GroupXmlTree.Name
          End If
          Dim groupAndFolderBL = New GroupAndFolderBL(dm.DataStore)
          newGroup = groupAndFolderBL.AddGroup(Me.DestinationGroupFolder, gid, name, Me.GroupOrder, True)
        Else
          newGroup.Name = Me.GroupXmlTree.Name
        End If
        newGroup.ConfigFileName = GroupXmlTree.Configuration
        ' Example: Configuration "gcf\a.gcf" copied as "gcf\a (1).gcf" makes the new group point
        ' at the copy.
        If createCopy And (GroupXmlTree.Configuration.IsNotEmpty AndAlso log.FilenamesChanged.ContainsKey(Me.GroupXmlTree.Configuration)) Then
          newGroup.ConfigFileName = log.FilenamesChanged(Me.GroupXmlTree.Configuration)
        End If
        newGroup.ApplicationFileName = Me.GroupXmlTree.Application

        Try
          ' Saves the group row before the child steps add rows that refer to it.
          dm.SaveChanges()
        Catch ex As Exception
          Fehler.Protocol.Write(New Exception("Die angegebene Datei enthält keine gültige Datengruppe!", ex))
          ' The outer handler below catches this InfoException too, so the caller gets Nothing and
          ' a message, not the exception.
          Throw New InfoException("Die angegebene Datei enthält keine gültige Datengruppe!")
        End Try

        'warning if config file missing
        If Me.Settings.DoImExportConfig AndAlso Me.GroupXmlTree.Configuration.IsNotNull Then
          ' The lookup key has its backslashes turned into forward slashes, the separator of the
          ' entry names added in UnzipFiles. The warning also appears when the entry was present
          ' but skipped by settings or permission checks.
          If Not files.ContainsKey(Me.GroupXmlTree.Configuration.Replace("\", "/")) Then
            Me.Messages.Add(String.Format("Die GCF konnte nicht importiert werden, da die zugehörige Datei {0} nicht in der Exportdatei existiert.", Me.GroupXmlTree.Configuration.Highlight))
          End If
        End If

        ' All links to users and metadata are made before CreateTables, which in turn creates
        ' relations and macros.
        CreateFolder(dm.DataStore, newGroup, Me.DestinationGroupFolder)
        CreateUserGroups(dm.DataStore, newGroup, createCopy)
        CreateUsers(dm.DataStore, newGroup, createCopy)
        CreateGroupMetadatas(dm.DataStore, newGroup, createCopy)
        CreateGroupModulConfigurations(dm.DataStore, newGroup, createCopy)
        ' Stays Guid.Empty when the first group has no database table.
        Dim firstdbpathID As Guid = Guid.Empty
        If Me.GroupXmlTree.FirstDatabaseTable.IsNotNull Then
          firstdbpathID = Me.GroupXmlTree.FirstDatabaseTable.DatabasepathID
        End If
        CreateTables(dm.DataStore, newGroup, Me.GroupXmlTree.ImportFilePath, firstdbpathID, createCopy, files, log)
        dm.SaveChanges()
        Return newGroup
      End Using
    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add("Die Gruppeneigenschaften konnten nicht korrekt importiert werden")
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' The folder is looked up by id in this context instead of attaching the passed object, and both
  ''' sides of the association are set. A folder id with no row is silently ignored.
  ''' </summary>
  Private Sub CreateFolder(context As CynoDor_ProjektManagementDataStore, groupToImport As Group, destinationFolder As GroupFolder)
    Try
      If destinationFolder.IsNull Then Exit Sub
      Dim folder = (From gf In context.GroupFolder
                    Where gf.GroupFolderID = destinationFolder.GroupFolderID).FirstOrDefault
      If folder.IsNotNull Then
        groupToImport.GroupFolder = folder
        folder.Groups.Add(groupToImport)
      End If
    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add("Der Gruppenordner konnte nicht angelegt werden")
    End Try
  End Sub

  ''' <summary>
  ''' User groups are matched by name with ToLower on both sides. An unknown name gives a message
  ''' and is skipped. An existing link between the user group and the group is reused without
  ''' updating its status; only a new link takes UserStatus from the XML.
  ''' </summary>
  Private Sub CreateUserGroups(context As CynoDor_ProjektManagementDataStore, groupToImport As Group, createCopy As Boolean)
    Try
      For Each xmlUserGroup In Me.GroupXmlTree.UserGroups.UserGroup
        Dim existingUserGroup = (From ug In context.UserGroup Where ug.Name.ToLower = xmlUserGroup.Name.ToLower).FirstOrDefault
        If existingUserGroup Is Nothing Then 'kann nur passieren, wenn Admin eine Usergroup gelöscht hat
          Me.Messages.Add(String.Format("Die Zuordnung für die Benutzergruppe {0} konnte nicht importiert werden.", xmlUserGroup.Name.Highlight))
          Continue For
        End If
        existingUserGroup.GroupUserGroup.LazyLoad()
        Dim idGroupUserGroup = If(createCopy, Guid.NewGuid, xmlUserGroup.GroupUserGroupId)
        Dim existingGroupUserGroup = (From gug In context.GroupUserGroup Where gug.UserGroup.UserGroupID = existingUserGroup.UserGroupID AndAlso gug.Group.GroupID = groupToImport.GroupID).FirstOrDefault
        If existingGroupUserGroup Is Nothing Then
          existingGroupUserGroup = GroupUserGroup.CreateGroupUserGroup(idGroupUserGroup, CInt(xmlUserGroup.UserStatus))
          context.AddToGroupUserGroup(existingGroupUserGroup)
        End If
        existingGroupUserGroup.Group = groupToImport
        existingGroupUserGroup.UserGroup = existingUserGroup
      Next
    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add("Die Benutzergruppenzuordnungen konnten nicht korrekt importiert werden")
    End Try
  End Sub

  ''' <summary>
  ''' Users are matched by name, ignoring case. An existing link must have the same id and belong to
  ''' this group, and its status is updated. In copy mode the id is always new, so a new link is
  ''' always created.
  ''' </summary>
  Private Sub CreateUsers(context As CynoDor_ProjektManagementDataStore, groupToImport As Group, createCopy As Boolean)
    Try
      For Each xmlUser In Me.GroupXmlTree.Users.User
        Dim existingUser = (From u In context.User Where u.Name.ToLower = xmlUser.Name.ToLower).FirstOrDefault
        If existingUser Is Nothing Then 'kann nur passieren, wenn Admin einen Benutzer gelöscht hat
          Me.Messages.Add(String.Format("Die Zuordnung für den Benutzer {0} konnte nicht importiert werden.", xmlUser.Name.Highlight))
          Continue For
        End If
        Dim id = If(createCopy, Guid.NewGuid, xmlUser.GroupUserID)
        Dim existingentry = (From m In context.GroupUser Where m.GroupUserID = id AndAlso m.Group.GroupID = groupToImport.GroupID).FirstOrDefault
        If existingentry Is Nothing Then
          existingentry = GroupUser.CreateGroupUser(id, CInt(xmlUser.UserStatus))
          context.AddToGroupUser(existingentry)
        Else
          existingentry.UserStatus = CInt(xmlUser.UserStatus)
        End If
        existingentry.Group = groupToImport
        existingentry.User = existingUser
      Next
    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add("Die Benutzerzuordnungen konnten nicht korrekt importiert werden.")
    End Try
  End Sub
  ''' <summary>
  ''' Metadata rows are matched by id alone. In a normal import an existing row is overwritten and
  ''' moved to this group, while copies always get a new row.
  ''' </summary>
  Private Sub CreateGroupMetadatas(context As CynoDor_ProjektManagementDataStore, groupToImport As Group, createCopy As Boolean)
    Try
      For Each md In Me.GroupXmlTree.GroupMetadatas.GroupMetadatas
        Dim metaId = If(createCopy, Guid.NewGuid, md.GroupMetaDataID)
        Dim meta = (From m In context.GroupMetaData Where m.GroupMetaDataID = metaId).FirstOrDefault
        If meta Is Nothing Then
          meta = GroupMetaData.CreateGroupMetaData(metaId, md.Key, md.Value)
          meta.Category = md.Category
          context.AddToGroupMetaData(meta)
        Else
          meta.Key = md.Key
          meta.Value = md.Value
          meta.Category = md.Category
        End If
        meta.Group = groupToImport
      Next
    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add("Die Metadaten der Gruppe konnten nicht korrekt importiert werden.")
    End Try
  End Sub
  Private Sub CreateGroupModulConfigurations(context As CynoDor_ProjektManagementDataStore, groupToImport As Group, createCopy As Boolean)
    Try
      For Each configGroup In Me.GroupXmlTree.ModulConfigurations.ModulConfigurations
        ' Copies get a new id. An existing label with that id is updated and assigned to this
        ' group.
        Dim newId = If(createCopy, Guid.NewGuid, configGroup.StaticlabelId)
        Dim existingentry = (From m In context.StaticLabel Where m.StaticLabelID = newId).FirstOrDefault
        If existingentry Is Nothing Then
          existingentry = StaticLabel.CreateStaticLabel(newId, configGroup.MapLayer)
          context.AddToStaticLabel(existingentry)
        End If
        existingentry.Group = groupToImport
        ' CInt and CBool throw on empty or non-numeric XML values, which ends the loop through the
        ' catch and leaves later configurations unimported.
        existingentry.Sort = CInt(configGroup.Sort)
        existingentry.DataText = configGroup.DataText
        existingentry.DataMax = CInt(configGroup.DataMax)
        existingentry.DataSelect = configGroup.DataSelect
        existingentry.DataShow = CBool(configGroup.DataShow)
      Next
    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add("Die Modulkonfiguration konnte nicht korrekt importiert werden.")
    End Try
  End Sub
  ''' <summary>
  ''' Takes the tables of the first group, skipping any whose name clashes with a different table
  ''' already in the group. Each remaining table is created or updated and linked to its file path
  ''' or database path, and its columns are imported. Relations and then macros follow once all
  ''' tables exist. Any exception ends the whole step with a message and leaves ImportedGroup unset.
  ''' </summary>
  Private Sub CreateTables(context As CynoDor_ProjektManagementDataStore, groupToImport As Group, destinationFilepathId As Guid, destinationDbPathId As Guid, createCopy As Boolean, files As Zip.Entry4ZipCollection, log As CopyingLog)
    Try
      'bestehende Tabellen
      groupToImport.Table.LazyLoad()
      Dim existingTables = groupToImport.Table.Select(Function(tbl) tbl).ToList
      For Each tblXml In Me.DataFromXml.Groups.GroupList(0).Tables.Tables
        'Prüfen, on es sich um eine schon vorhandene Tabelle handelt
        If existingTables.Any(Function(t) t.NameInternal = tblXml.Name And t.TableID <> tblXml.Id.ToGuid) Then
          Me.Messages.Add(String.Format("Die Tabelle {0} ist schon Teil dieser Gruppe und kann nicht erneut hinzugefügt werden.", tblXml.Name.Highlight))
          Continue For
        End If

        ' A non-empty FileName marks a file-backed table; an empty one takes the database-path
        ' branch below.
        Dim istDb As Boolean = Not tblXml.FileName.IsEmpty

        Dim tabid = New Guid(tblXml.Id)
        If createCopy Then
          tabid = Guid.NewGuid
          ' The key is the XML id string as written. CreateTableRelations looks up the XML's
          ' SourceTable and DestinationTable strings, so the ids must be spelled the same way in
          ' both places.
          log.TableIdsChanged.Add(tblXml.Id, tabid)
        End If
        Dim newtable = (From m In context.Table Where m.TableID = tabid).FirstOrDefault
        Dim isTableNew = newtable.IsNull
        If newtable.IsNull Then
          newtable = Table.CreateTable(tabid, tblXml.Name, 10)
          ' Falls back to the table name when the export has no alias.
          newtable.AliasInternal = If(tblXml.Aliasname.IsNotEmpty, tblXml.Aliasname, tblXml.Name)
          context.AddToTable(newtable)
        Else
          With newtable
            .TableMetaData.LazyLoad()
            .ColumnMetaData.LazyLoad()
            .ColumnInfo.LazyLoad()
            .NameInternal = tblXml.Name
            .AliasInternal = If(tblXml.Aliasname.IsNotEmpty, tblXml.Aliasname, tblXml.Name)
          End With
        End If
        newtable.Schema = tblXml.Schema
        newtable.Group = groupToImport
        newtable.Thematic = tblXml.Thematic
        ' Missing or unreadable flags count as False.
        newtable.Hide = CynoDor.Extensions.ObjectExtensions.ConvertToBoolean(tblXml.HideFlag, False)
        newtable.ReadOnly = CynoDor.Extensions.ObjectExtensions.ConvertToBoolean(tblXml.ReadOnlyFlag, False)
        If istDb Then
          'Filepath-Tabelle
          newtable.FileName = tblXml.FileName
          ' In copy mode the key is the file name as written in the XML. For example "sub\a.shp"
          ' becomes "proj\sub\a.shp", as recorded by CopyFiles.
          If log.FilenamesChanged.ContainsKey(tblXml.FileName) Then
            'Kopie, geänderten Dateinamen übernehmen
            newtable.FileName = log.FilenamesChanged(tblXml.FileName)
          End If

          ' destinationFilepathId is the group's ImportFilePath, which ImportGroup may have
          ' overridden from Settings and ImportGroupAsCopy replaces with its filePath.
          Dim tblFilepath = (From tt In context.FilePath Where tt.FilePathID = destinationFilepathId).FirstOrDefault
          If tblFilepath.IsNotNull Then
            'wird verwendet, wenn die xml-Struktur noch altes Format hat, in dem die Filepaths per Group eingebunden werden, statt per Table
            newtable.FilePath = tblFilepath
          End If

          If Me.Settings.DoImExportData Then
            Dim expectedFilepathname = IO.Path.Combine("Data", tblXml.FileName)
            ' Both separators are tried because Path.Combine yields "Data\sub\a.shp" while archive
            ' entries use "Data/sub/a.shp".
            If Not files.ContainsKey(expectedFilepathname) And Not files.ContainsKey(expectedFilepathname.Replace("\", "/")) Then
              Me.Messages.Add($"Die Relation {tblXml.Name.Highlight} konnte nicht vollständig importiert werden, da die zugehörige Datei {expectedFilepathname.Highlight} nicht in der Exportdatei existiert.")
            End If
          End If
        Else
          'Datenbank-Tabelle
          Dim tblDatabasepath = (From tt In context.DatabasePath Where tt.DatabasePathID = destinationDbPathId).FirstOrDefault

          If tblDatabasepath.IsNotNull Then
            newtable.DatabasePath = tblDatabasepath
          Else
            ' CreateDbPath returns Nothing on error, and the table is then left without a database
            ' path.
            newtable.DatabasePath = CreateDbPath(tblXml, context)
          End If
        End If
        ' For strings VB treats Nothing as "", so an empty Style in the XML keeps the stored
        ' style.
        If tblXml.Style <> Nothing Then newtable.Style = tblXml.Style

        ' CInt throws on an empty or non-numeric Order, which aborts the whole step, including
        ' relations and macros.
        newtable.Order = CInt(tblXml.Order)

        ' TblLinkData catches its own errors, so one broken table does not stop the loop.
        TblLinkData(newtable, context, tblXml, isTableNew, createCopy)
      Next

      ' Relations come after the loop so both ends of each relation can be found by id. Macros
      ' come next because they read the relation id changes recorded there.
      CreateTableRelations(context, createCopy, log)

      CreateMacros(context, groupToImport, createCopy, log)

      Me._importedGroup = groupToImport
    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add("Die Tabellen konnten nicht korrekt importiert werden")
    End Try
  End Sub
  ''' <summary>
  ''' Keeps the XML's DatabasepathID even in copy mode and makes the name unique. DbPathExists
  ''' queries a separately opened store, so it sees only saved paths, not those added to this
  ''' context.
  ''' </summary>
  Private Function CreateDbPath(tableXml As CynoDor.Project.Management.Client.ImExport.Xml.Table, context As CynoDor_ProjektManagementDataStore) As DatabasePath
    Try
      Dim newname = ProjektManagementDataStoreBL.GetNextFreeName(tableXml.DbName, Function(s) DbPathExists(s))
      Dim dbpath = DatabasePath.CreateDatabasePath(tableXml.DatabasepathID, newname, tableXml.ServerName, tableXml.DatabaseName)
      dbpath.UserName = tableXml.UserName
      dbpath.Password = tableXml.Password
      dbpath.Type = tableXml.Type
      dbpath.MetaData = tableXml.MetaData
      dbpath.DSN = tableXml.DSN
      ' The description names the import and the local date and time of creation.
      dbpath.Description = $"erstellt beim Import von {Me.Settings.ImExportName.Highlight} am {Date.Now}"
      context.AddToDatabasePath(dbpath)
      Return dbpath
    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add("Der Datenbankpfad konnte nicht korrekt importiert werden")
    End Try
    Return Nothing
  End Function

  ''' <summary>
  ''' Compares names case-insensitively by lowering both sides.
  ''' </summary>
  Private Function DbPathExists(name As String) As Boolean
    Using pmd = ApplicationInfo.GetInfo.ProjektManagementDataStore
      Return (From fp In pmd.DatabasePath Where fp.Name.ToLower = name.ToLower).Count > 0
    End Using
  End Function
  ''' <summary>
  ''' For an existing table it first deletes the old table metadata, column metadata and column
  ''' infos, saving after each kind, and then rebuilds them from the XML. A "PrimaryKey" metadata
  ''' entry is not stored; it marks a column instead. Column metadata is handled last by
  ''' ImportColumnMetaData, sharing the column dictionary built here.
  ''' </summary>
  Private Sub TblLinkData(tableToImport As Table, context As CynoDor_ProjektManagementDataStore, tableXml As CynoDor.Project.Management.Client.ImExport.Xml.Table, isTableNew As Boolean, createCopy As Boolean)
    Try

      Dim importedSomeColumnNotInPg11 As Boolean = False
      If Not isTableNew Then
        '********************
        'Alte Metadaten löschen
        Try
          tableToImport.TableMetaData.LazyLoad()
          tableToImport.ColumnMetaData.LazyLoad()
          tableToImport.ColumnInfo.LazyLoad()

          For Each tmd In (From t In context.TableMetaData Where t.Table.TableID = tableToImport.TableID)
            context.DeleteObject(tmd)
          Next
          context.SaveChanges()
          For Each tmd In (From t In context.ColumnMetaData Where t.Table.TableID = tableToImport.TableID)
            context.DeleteObject(tmd)
          Next
          context.SaveChanges()
          For Each tmd In (From t In context.ColumnInfo Where t.Table.TableID = tableToImport.TableID)
            context.DeleteObject(tmd)
          Next
          context.SaveChanges()
        Catch ex As Exception
          ApplicationInfo.GetInfo.Message.Show(ex)
        End Try
      End If

      '********************
      Dim primaryKeyNames As String = String.Empty
      ' When several "PrimaryKey" entries exist, the last one wins.
      For Each tmd In tableXml.TableMetadatas.TableMetadata
        Dim newID = If(createCopy, Guid.NewGuid, tmd.TableMetadataId)
        Dim meta = TableMetaData.CreateTableMetaData(newID, tmd.Key, tmd.Value)
        If IsEqual(meta.Key, "PrimaryKey", True) Then
          primaryKeyNames = meta.Value
        Else
          meta.Table = tableToImport
          meta.Category = tmd.Category
          context.AddToTableMetaData(meta)
        End If
      Next

      '********************
      Dim colList As New Dictionary(Of String, ColumnInfo)
      ' When ColumnInfos is Nothing, ?. gives Nothing and the comparison is not True, so the block
      ' is skipped.
      If tableXml.ColumnInfos.ColumnInfos?.Count > 0 Then
        For Each ci In tableXml.ColumnInfos.ColumnInfos
          Dim newID = If(createCopy, Guid.NewGuid, ci.ColumnInfoID)
          Dim newInt As Integer = 0
          ' A non-numeric SequenceNumber leaves 0.
          Integer.TryParse(ci.SequenceNumber, newInt)
          Dim colInfo = ColumnInfo.CreateColumnInfo(newID, ci.Name, ci.DisplayName, String.Empty, ci.DataType, newInt)
          ' The dictionary compares names case-sensitively, and Add throws on a repeated column
          ' name. That ends this table's import with a message.
          colList.Add(colInfo.Name, colInfo)

          newInt = 0
          Dim newBool As Boolean = False
          If Not Integer.TryParse(ci.DataTypeDecimals, newInt) Then newInt = 0
          colInfo.DataTypeDecimals = newInt
          If Not Integer.TryParse(ci.DataTypeLength, newInt) Then newInt = 0
          colInfo.DataTypeLength = newInt
          colInfo.Format = ci.Format
          ' Boolean.TryParse accepts "True" or "false" in any case but not "1", so such values
          ' become False.
          If Not Boolean.TryParse(ci.HasFileLink, newBool) Then newBool = False
          colInfo.HasFileLink = newBool
          If Not Boolean.TryParse(ci.HasHyperlink, newBool) Then newBool = False
          colInfo.HasHyperlink = newBool
          If Not Boolean.TryParse(ci.HasPictureHeaderLink, newBool) Then newBool = False
          colInfo.HasPictureHeaderLink = newBool
          If Not Boolean.TryParse(ci.IsForEqualitySearch, newBool) Then newBool = False
          colInfo.IsForEqualitySearch = newBool
          If Not Boolean.TryParse(ci.IsForFileCard, newBool) Then newBool = False
          colInfo.IsForFileCard = newBool
          If Not Boolean.TryParse(ci.IsForSearchDialog, newBool) Then newBool = False
          colInfo.IsForSearchDialog = newBool
          If Not Boolean.TryParse(ci.IsIncludedInQuery, newBool) Then newBool = False
          colInfo.IsIncludedInQuery = newBool
          If Not Boolean.TryParse(ci.IsPrimaryKey, newBool) Then newBool = False
          colInfo.IsPrimaryKey = newBool

          ' Exports older than 1.1 carry no spatial flag, NetType or Index. A column counts as
          ' spatial when its display name is "OBJECT", type and format are derived, and Index
          ' copies the sequence number.
          If ImportGeoZipVersion < New Version("1.1") Then
            colInfo.IsSpatial = (ci.DisplayName = "OBJECT")
            colInfo.UpdateNetTypeAndFormat()
            colInfo.Index = colInfo.SequenceNumber
            importedSomeColumnNotInPg11 = True
          Else
            If Not Boolean.TryParse(ci.IsSpatial, newBool) Then newBool = False
            colInfo.IsSpatial = newBool
            colInfo.NetType = ci.NetType
            ' A missing or non-numeric Index falls back to the sequence number.
            If Not Integer.TryParse(ci.Index, newInt) Then newInt = colInfo.SequenceNumber
            colInfo.Index = newInt
          End If

          colInfo.Table = tableToImport
          context.AddToColumnInfo(colInfo)
        Next
      End If
      ' The named column is marked as key. If no such column exists, a new one is created with the
      ' next sequence number; with three columns, for example, it gets 3.
      If primaryKeyNames.IsNotEmpty Then
        Dim prKtableInfo As ColumnInfo
        If colList.ContainsKey(primaryKeyNames) Then
          prKtableInfo = colList(primaryKeyNames)
        Else
          prKtableInfo = ColumnInfo.CreateColumnInfo(Guid.NewGuid, primaryKeyNames, String.Empty, String.Empty, String.Empty, colList.Count)
          colList.Add(prKtableInfo.Name, prKtableInfo)
          prKtableInfo.Table = tableToImport
          context.AddToColumnInfo(prKtableInfo)
        End If
        prKtableInfo.IsPrimaryKey = True
      End If
      ' Saved first so CorrectColumnInfos works on the stored columns of the table.
      context.SaveChanges()
      If importedSomeColumnNotInPg11 Then
        Dim cibl = New ColumnInfoBL(context)
        cibl.CorrectColumnInfos(tableToImport, tableToImport.ColumnInfo.ToList, False, True)
      End If

      ImportColumnMetaData(context, tableToImport, tableXml, colList, createCopy)
    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add($"Die Tabelle {tableToImport.DisplayName.Highlight} konnten nicht korrekt importiert werden.")
    End Try
  End Sub

  ''' <summary>
  ''' Each entry addresses a column by name, creating the column when it is missing. Known keys set
  ''' ColumnInfo properties and any other key becomes a ColumnMetaData row. Nothing is saved here;
  ''' the rows are committed by a later SaveChanges on the same context.
  ''' </summary>
  Private Sub ImportColumnMetaData(context As CynoDor_ProjektManagementDataStore, tableToImport As Table, tableXml As CynoDor.Project.Management.Client.ImExport.Xml.Table, ByRef colList As Dictionary(Of String, ColumnInfo), createCopy As Boolean)
    Try
      Dim hasHyperlink As Boolean = False
      Dim hasFilelink As Boolean = False
      Dim hasPictureheaderLink As Boolean = False
      Dim isForSearchDialog As Boolean = False
      Dim isForFileCard As Boolean = False
      Dim isIncludedinQuery As Boolean = True
      Dim isForHistogramm As Boolean = False

      Dim tempKey2SequenceNo As Integer = -1 'Die tempkey2SequenceNo sorgt dafür, dass sequenceNumbers, die als Text vorliegen, eine neue sequenceNumber erhalten (in negtiven bereich, sodass keien conflikte auftreten)

      For Each columnMd In tableXml.ColumnMetadatas.ColumnMetadatas
        Dim id = If(createCopy, Guid.NewGuid, columnMd.ColumnMetaDataID)
        Dim colInfo As ColumnInfo
        If colList.ContainsKey(columnMd.Name) Then
          colInfo = colList(columnMd.Name)
        Else
          colInfo = ColumnInfo.CreateColumnInfo(id, columnMd.Name, String.Empty, String.Empty, String.Empty, colList.Count)
          colList.Add(colInfo.Name, colInfo)
          colInfo.Table = tableToImport
          context.AddToColumnInfo(colInfo)
        End If
        ' TryParse resets its output on failure, so a flag value from an earlier entry never
        ' carries over to the next column.
        Select Case columnMd.Key
          Case ColumnMetaDataKey.HasHyperlink.ToString
            If Not Boolean.TryParse(columnMd.Value, hasHyperlink) Then hasHyperlink = False
            colInfo.HasHyperlink = hasHyperlink
          Case ColumnMetaDataKey.HasFileLink.ToString
            If Not Boolean.TryParse(columnMd.Value, hasFilelink) Then hasFilelink = False
            colInfo.HasFileLink = hasFilelink
          Case ColumnMetaDataKey.HasPictureHeaderLink.ToString
            If Not Boolean.TryParse(columnMd.Value, hasPictureheaderLink) Then hasPictureheaderLink = False
            colInfo.HasPictureHeaderLink = hasPictureheaderLink
          Case ColumnMetaDataKey.IsForSearchDialog.ToString
            If Not Boolean.TryParse(columnMd.Value, isForSearchDialog) Then isForSearchDialog = False
            colInfo.IsForSearchDialog = isForSearchDialog
          Case ColumnMetaDataKey.IsForFileCard.ToString
            If Not Boolean.TryParse(columnMd.Value, isForFileCard) Then isForFileCard = False
            colInfo.IsForFileCard = isForFileCard
          Case ColumnMetaDataKey.IsIncludedInQuery.ToString
            If Not Boolean.TryParse(columnMd.Value, isIncludedinQuery) Then isIncludedinQuery = False
            colInfo.IsIncludedInQuery = isIncludedinQuery
          Case ColumnMetaDataKey.IsForHistogramm.ToString
            If Not Boolean.TryParse(columnMd.Value, isForHistogramm) Then isForHistogramm = False
            ' The IsForHistogramm key sets IsForEqualitySearch.
            colInfo.IsForEqualitySearch = isForHistogramm
          Case ColumnMetaDataKey.DisplayName.ToString
            colInfo.DisplayName = columnMd.Value
          Case ColumnMetaDataKey.SequenceNumber.ToString
            Dim seqNumber As Integer = 0
            ' Example: two non-numeric values, "abc" and then "x", get -1 and -2, so they cannot
            ' collide with parsed numbers.
            If Not Integer.TryParse(columnMd.Value, seqNumber) Then
              seqNumber = tempKey2SequenceNo
              tempKey2SequenceNo -= 1
            End If
            colInfo.SequenceNumber = seqNumber
          Case Else
            Dim colMeta = ColumnMetaData.CreateColumnMetaData(id, columnMd.Name, columnMd.Key, columnMd.Value)
            colMeta.Table = tableToImport
            context.AddToColumnMetaData(colMeta)
        End Select
      Next

    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add("Die Metadaten der Spaltenkonnten nicht korrekt importiert werden")
    End Try
  End Sub

  ''' <summary>
  ''' Runs only when DoImExportMacros is set. In copy mode the table ids are translated through the
  ''' log. Relations whose tables are not both in the store are skipped with a message naming what
  ''' is missing.
  ''' </summary>
  Private Sub CreateTableRelations(context As CynoDor_ProjektManagementDataStore, createCopy As Boolean, log As CopyingLog)
    If Not Me.Settings.DoImExportMacros Then Exit Sub
    Try
      For Each tblrelXml In Me.DataFromXml.TableRelations.TableRelation
        Dim sourceId As Guid = New Guid(tblrelXml.SourceTable)
        ' Example: XML SourceTable "A" that CreateTables copied as "A2" makes the relation start
        ' at "A2".
        If createCopy And log.TableIdsChanged.ContainsKey(tblrelXml.SourceTable) Then
          'verwende die ID der kopierten Tabelle
          sourceId = log.TableIdsChanged(tblrelXml.SourceTable)
        End If
        Dim destId As Guid = New Guid(tblrelXml.DestinationTable)
        If createCopy And log.TableIdsChanged.ContainsKey(tblrelXml.DestinationTable) Then
          'verwende die ID der kopierten Tabelle
          destId = log.TableIdsChanged(tblrelXml.DestinationTable)
        End If
        Dim sourceTable = (From t In context.Table Where t.TableID = sourceId).FirstOrDefault
        Dim destinationTable = (From t In context.Table Where t.TableID = destId).FirstOrDefault

        If sourceTable.IsNotNull AndAlso destinationTable.IsNotNull Then
          Dim id As Guid = If(createCopy, Guid.NewGuid, New Guid(tblrelXml.Id))
          ' Recorded so CreateMacros can attach copied macros to the copied relation.
          If createCopy And Not log.TableRelationIdsChanged.ContainsKey(tblrelXml.Id) Then
            log.TableRelationIdsChanged.Add(tblrelXml.Id, id)
          End If

          Dim existingTblrelInfo = (From m In context.TableRelation Where m.TableRelationID = id).FirstOrDefault
          If existingTblrelInfo Is Nothing Then
            existingTblrelInfo = TableRelation.CreateTableRelation(id, tblrelXml.RelationType)
            context.AddToTableRelation(existingTblrelInfo)
          Else
            existingTblrelInfo.RelationType = tblrelXml.RelationType
          End If
          existingTblrelInfo.SourceTable = sourceTable

          existingTblrelInfo.SourceTable.Group = (From tg In context.Table Where tg.TableID = sourceId Select tg.Group).FirstOrDefault
          existingTblrelInfo.DestinationTable = destinationTable
          existingTblrelInfo.DestinationTable.Group = (From tg In context.Table Where tg.TableID = destId Select tg.Group).FirstOrDefault
          existingTblrelInfo.SourceColumn = tblrelXml.SourceColumn
          existingTblrelInfo.DestinationColumn = tblrelXml.DestinationColumn
          existingTblrelInfo.RelationType = tblrelXml.RelationType
          existingTblrelInfo.MultiJoin = tblrelXml.MultiJoin
          existingTblrelInfo.Type = tblrelXml.Type
          ' Written only when the XML value is not False, so an existing relation keeps its flag
          ' when the XML says False.
          If Not tblrelXml.NoDeleteCascade = False Then
            existingTblrelInfo.NoDeleteCascade = tblrelXml.NoDeleteCascade
          End If
          If tblrelXml.Sort <> Nothing Then
            existingTblrelInfo.Sort = CInt(tblrelXml.Sort)
          End If

        Else
          ' Select Case True runs the first case that is true; both tables present never reaches
          ' this branch.
          Select Case True
            Case sourceTable Is Nothing AndAlso destinationTable Is Nothing
              Dim temp = tblrelXml.SourceTablename + "->" + tblrelXml.DestinationTablename
              Me.Messages.Add($"Verknüpfung {temp.Highlight} konnte wegen der fehlenden Tabellen nicht importiert werden.")
            Case sourceTable IsNot Nothing AndAlso destinationTable Is Nothing
              Dim temp = sourceTable.DisplayName + "->" + tblrelXml.DestinationTablename
              Me.Messages.Add($"Verknüpfung {temp.Highlight} konnte wegen der fehlenden Tabelle {tblrelXml.DestinationTablename.Highlight} nicht importiert werden.")
            Case sourceTable Is Nothing AndAlso destinationTable IsNot Nothing
              Dim temp = tblrelXml.SourceTablename + "->" + destinationTable.DisplayName
              Me.Messages.Add($"Verknüpfung {temp.Highlight} konnte wegen der fehlenden Tabelle {tblrelXml.SourceTablename.Highlight} nicht importiert werden.")
            Case Else
          End Select
        End If
      Next
      ' Saved before the links are built, because CreateTableRelationLink looks relations up in
      ' the store by id.
      context.SaveChanges()
      CreateTableRelationLink(context, createCopy)

    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add("Die Verknüpfungen konten nicht korrekt importiert werden.")
    End Try

  End Sub

  ''' <summary>
  ''' Link, parent and child ids come from the XML as written. A parent or child relation missing
  ''' from the store is created as a bare relation with the outer relation's RelationType. Nothing
  ''' is saved here; CreateMacros or CreateGroup commit these rows later.
  ''' </summary>
  Private Sub CreateTableRelationLink(context As CynoDor_ProjektManagementDataStore, createCopy As Boolean)
    Try
      For Each tblrelXml In Me.DataFromXml.TableRelations.TableRelation

        For Each tblrelxmlLink In tblrelXml.TableRelationLink
          Dim existingTblrelinkInfo = (From m In context.TableRelationLink Where m.TableRelationLinkID.ToString = tblrelxmlLink.TableRelationLinkID.ToString).FirstOrDefault
          If existingTblrelinkInfo Is Nothing Then
            existingTblrelinkInfo = TableRelationLink.CreateTableRelationLink(tblrelxmlLink.TableRelationLinkID.ToGuid)
          Else
            existingTblrelinkInfo.TableRelationLinkID = tblrelxmlLink.TableRelationLinkID.ToGuid
          End If
          Dim existingTableRelationInfo = (From tt In context.TableRelation Where tt.TableRelationID.ToString = tblrelxmlLink.ParentTableRelationID).FirstOrDefault
          If existingTableRelationInfo IsNot Nothing Then
            existingTblrelinkInfo.TableRelationParent = existingTableRelationInfo
            existingTblrelinkInfo.TableRelationParent.TableRelationID = tblrelxmlLink.ParentTableRelationID.ToGuid
          Else
            'table existiert vorher nicht, neu anlegen
            Dim tableRelationInfo = TableRelation.CreateTableRelation(New Guid(tblrelxmlLink.ParentTableRelationID), tblrelXml.RelationType)
            context.AddToTableRelation(tableRelationInfo)
            existingTblrelinkInfo.TableRelationParent = tableRelationInfo
            existingTblrelinkInfo.TableRelationParent.TableRelationID = tableRelationInfo.TableRelationID
          End If
          Dim existingTableRelationInfoChild = (From tt In context.TableRelation Where tt.TableRelationID.ToString = tblrelxmlLink.ChildTableRelationID.ToString).FirstOrDefault
          If existingTableRelationInfoChild IsNot Nothing Then
            existingTblrelinkInfo.TableRelationChild = existingTableRelationInfoChild
            existingTblrelinkInfo.TableRelationChild.TableRelationID = tblrelxmlLink.ChildTableRelationID.ToGuid
          Else
            'table existiert vorher nicht, neu anlegen
            Dim tableRelationInfo = TableRelation.CreateTableRelation(New Guid(tblrelxmlLink.ChildTableRelationID), tblrelXml.RelationType)
            context.AddToTableRelation(tableRelationInfo)
            existingTblrelinkInfo.TableRelationChild = tableRelationInfo
            existingTblrelinkInfo.TableRelationChild.TableRelationID = tableRelationInfo.TableRelationID
          End If


          existingTblrelinkInfo.Order = CInt(tblrelxmlLink.Order)
          ' The link is added only when no stored link has its id, so an existing link is updated
          ' instead of duplicated.
          Dim storedLink = (From tt In context.TableRelationLink Where tt.TableRelationLinkID.ToString = existingTblrelinkInfo.TableRelationLinkID.ToString).FirstOrDefault
          If storedLink Is Nothing Then
            'existiert noch nicht, neuanlegen
            context.AddToTableRelationLink(existingTblrelinkInfo)
          End If
        Next
      Next
    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add("Die Verknüpfungen konten nicht korrekt importiert werden.")
    End Try

  End Sub

  ''' <summary>
  ''' Runs only when DoImExportMacros is set. For each macro of the first group it warns about a
  ''' missing file, resolves the file path and relation, and creates or updates the macro and its
  ''' link to the group. All of this is saved once at the end.
  ''' </summary>
  Private Sub CreateMacros(context As CynoDor_ProjektManagementDataStore, groupToImport As Group, createCopy As Boolean, log As CopyingLog)
    If Not Me.Settings.DoImExportMacros Then Exit Sub
    Try

      Dim defaultFilepath = (From f In context.FilePath Where f.FilePathID = Me.PreliminaryMacroFilePathInfo.Id).FirstOrDefault

      For Each mcrXml In Me.GroupXmlTree.Macros.Macros

        ' A missing file only adds a warning; the macro row is still created. The archive is
        ' opened again for each macro.
        If Not mcrXml.Relativepath.IsEmpty AndAlso Not Zip.IsFileExistingInZip(Me.Filename, mcrXml.Relativepath) Then
          Me.Messages.Add(String.Format("{1} ({0}) konnte nicht importiert werden, da die zugehörige Datei {2} nicht in der Exportdatei existiert.", mcrXml.TypeName, mcrXml.Name.Highlight, mcrXml.Relativepath.Highlight))
        End If

        Dim mcrFilepath = (From f In context.FilePath Where f.FilePathID = mcrXml.FilePathId).FirstOrDefault
        ' A macro whose own file path is unknown in the store falls back to the default macro
        ' path, with a message, as long as file macros are imported.
        If (Not mcrXml.Filepath.IsEmpty AndAlso mcrFilepath.IsNull AndAlso defaultFilepath.IsNotNull) And Me.Settings.DoImExportFileMacros Then
          Me.Messages.Add($"{mcrXml.TypeName} {mcrXml.Name.Highlight} wurde ins Verzeichnis {defaultFilepath.NetworkPath.Highlight} importiert.")
          mcrFilepath = defaultFilepath
        End If

        Dim mcrTableRelation As TableRelation = Nothing
        ' In VB, = "" is also true for Nothing, so macros without a relation skip this block.
        If Not mcrXml.TableRelationId = "" Then
          Dim tmpid As New Guid(mcrXml.TableRelationId)
          If createCopy And log.TableRelationIdsChanged.ContainsKey(mcrXml.TableRelationId) Then
            tmpid = log.TableRelationIdsChanged(mcrXml.TableRelationId)
          End If
          mcrTableRelation = (From tr2 In context.TableRelation Where tr2.TableRelationID = tmpid).FirstOrDefault
          ' The macro is still created; its TableRelation is then left Nothing.
          If mcrTableRelation.IsNull Then
            Me.Messages.Add($"{mcrXml.TypeName} {mcrXml.Name.Highlight} konnte wegen der fehlenden Verknüpfung nicht importiert werden.")
          End If
        End If

        Dim mcrId As Guid = New Guid(mcrXml.Id)
        If createCopy Then
          ' The log keeps this map, so the same XML macro id always yields the same copy id within
          ' one log.
          If log.MacroIdsChanged.ContainsKey(mcrXml.Id) Then
            mcrId = log.MacroIdsChanged(mcrXml.Id)
          Else
            mcrId = Guid.NewGuid
            log.MacroIdsChanged.Add(mcrXml.Id, mcrId)
          End If
        End If
        Dim macroToImport = (From m In context.Macro Where m.MacroID = mcrId).FirstOrDefault
        If macroToImport Is Nothing Then
          macroToImport = Macro.CreateMacro(mcrId, mcrXml.Name)
          context.AddToMacro(macroToImport)
        End If
        macroToImport.Text = mcrXml.Text
        ' For file macros the text is a file name. In copy mode it is replaced by the name of the
        ' copy.
        If Not mcrXml.Filepath.IsEmpty And log.FilenamesChanged.ContainsKey(macroToImport.Text) Then
          macroToImport.Text = log.FilenamesChanged(macroToImport.Text)
        End If
        ' The group's macro file path wins over the path resolved per macro. Macros without a
        ' Filepath keep whatever FilePath they already had.
        Dim filepathyDB = (From tt In context.FilePath Where tt.FilePathID = Me.GroupXmlTree.ImportMacroFilePath).FirstOrDefault
        If filepathyDB.IsNotNull And mcrXml.Filepath <> "" Then
          macroToImport.FilePath = filepathyDB
        ElseIf mcrXml.Filepath <> "" Then
          macroToImport.FilePath = mcrFilepath
        End If
        If mcrXml.Sort <> Nothing Then
          macroToImport.Sort = CInt(mcrXml.Sort)
        End If
        macroToImport.Menu = mcrXml.Menu
        macroToImport.ButtonPad = mcrXml.Buttonpad
        macroToImport.Icon = mcrXml.Icon

        If mcrXml.Type <> "" Then
          macroToImport.Type = CInt(mcrXml.Type)
        End If
        If Not mcrXml.TableRelationId.IsEmpty Then
          macroToImport.TableRelation = mcrTableRelation
        End If
        Dim groupmacroId As Guid = If(createCopy, Guid.NewGuid, mcrXml.GroupMacroId)
        Dim groupMacroEntry = (From m In context.GroupMacro Where m.GroupMacroID = groupmacroId).FirstOrDefault
        If groupMacroEntry Is Nothing Then
          groupMacroEntry = GroupMacro.CreateGroupMacro(groupmacroId)
          context.AddToGroupMacro(groupMacroEntry)
        End If
        If groupToImport IsNot Nothing Then
          groupMacroEntry.Group = groupToImport
          groupMacroEntry.Macro = macroToImport
        End If

      Next
      ' This single save also commits rows left unsaved by ImportColumnMetaData and
      ' CreateTableRelationLink.
      context.SaveChanges()
    Catch ex As Exception
      ApplicationInfo.GetInfo.Protocol.Write(ex)
      Me.Messages.Add("Die Funktionen konnten nicht korrekt importiert werden")
    End Try
  End Sub

  ''' <summary>
  ''' e.Error carries any exception thrown by ImportGroup; e.Result is never set.
  ''' </summary>
  Private Sub Worker_ImportCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
    RaiseEvent Finished(Me, e)
  End Sub

  ''' <summary>
  ''' Runs on the worker thread. Messages and the lazy properties are filled without locking, so
  ''' reading them before Finished races with the import.
  ''' </summary>
  Private Sub Worker_Import(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
    Me.ImportGroup()
  End Sub

End Class
End Namespace
