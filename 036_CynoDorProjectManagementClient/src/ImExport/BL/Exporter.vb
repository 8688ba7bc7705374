' Exports one project-management group as a password-protected zip archive. SetXmlTree first reads
' the group, its tables, metadata, users, user groups, module configurations, macros and table
' relations from the data store into a serialisable CynoDorData tree, guided by the flags in
' Settings. CreateZip then writes that tree to a temporary XML file. GetExportFiles collects macro
' files, data files, the configuration with its plugin and lib folder, and the XML into an
' Entry4ZipCollection, and Zip.Create packs them. ExportGroupAsync runs the same path on a
' BackgroundWorker and reports through Finished. Settings must be assigned before either entry
' point is called.
Imports CynoDor.Project.Management.Client.ImExport.Xml
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData.EntityExtensions
Imports CynoDor.Shared.Tools
Imports CynoDor.Shared.Tools.Zip
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml
Imports System.Xml.Serialization
Imports CynoDor.Project.Management.Client.Fehler

Namespace ImExport.BL
Public Class Exporter
    ''' <summary>
    ''' Raised when the background export ends; an exception thrown by ExportGroup on the worker
    ''' reaches handlers in e.Error rather than being thrown to the caller.
    ''' </summary>
    Public Event Finished(sender As Exporter, e As System.ComponentModel.RunWorkerCompletedEventArgs)

#Region "Properties"
    ''' <summary>
    ''' Per-file problems met during zipping are collected here as user-facing German texts instead
    ''' of aborting the export.
    ''' </summary>
    Private _messages As List(Of String)
    Public ReadOnly Property Messages As List(Of String)
        Get
            ' Created on first access, so callers never see Nothing even before an export has run.
            If _messages.IsNull Then _messages = New List(Of String)
            Return _messages
        End Get
    End Property
    ''' <summary>
    ''' Set by AddGcfOrCfgConfigToZip and reset to Nothing for each group in GetExportFiles. If
    ''' config is not exported, it stays Nothing, in which case Directory.Exists returns False and
    ''' the lib steps do nothing.
    ''' </summary>
    Private Property LibFullPath As String
    ''' <summary>
    ''' Target zip path for the asynchronous export; the synchronous ExportGroup takes the path as a
    ''' parameter instead.
    ''' </summary>
    Public Property Filename As String
    Public Property GroupToExport As ManagementData.Group
    Public Property Settings As ExportSettings
    ''' <summary>
    ''' Built by SetXmlTree and read by CreateXmlFile and GetExportFiles, so it must be set before
    ''' either of them runs.
    ''' </summary>
    Public Property ExportingDataXmlTree As CynoDorData
#End Region

    ''' <summary>
    ''' GroupToExport, Filename and Settings must be set first, because the worker reads them rather
    ''' than taking arguments.
    ''' </summary>
    Public Sub ExportGroupAsync()
        Dim worker = New BackgroundWorker()
        AddHandler worker.DoWork, AddressOf Worker_Export
        AddHandler worker.RunWorkerCompleted, AddressOf Worker_ExportCompleted
        worker.RunWorkerAsync()
    End Sub

    Public Sub ExportGroup(group As ManagementData.Group, path As String)
        Try
            GroupToExport = group
            SetXmlTree()
            ' With an empty path only the XML tree is built, so a caller can inspect
            ' ExportingDataXmlTree or call GetExportFiles without writing a zip.
            If path.IsNotEmpty Then CreateZip(path)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "Creating xml tree"
    ''' <summary>
    ''' When GroupToExport is Nothing, ExportingDataXmlTree is left untouched and keeps any earlier
    ''' value.
    ''' </summary>
    Private Sub SetXmlTree()
        Dim ret = New CynoDorData With {
                .GeoZipVersion = ExporterBase.GeoZipVersion.ToString
            }

        If GroupToExport.IsNotNull Then
            Using bl = Globals.AppInfo.ProjektManagementDataStoreBL
                Dim xmlGroup = GetXmlSubtreeWithGroup(bl)
                ret.Groups.GroupList.Add(xmlGroup)
                ' Relations are exported only with the group; GetXmlTableRelations also returns an
                ' empty list unless macros are exported.
                If Settings.DoExportGroup Then ret.TableRelations = New TableRelations With {.TableRelation = GetXmlTableRelations(bl.DataStore)}
            End Using

            ExportingDataXmlTree = ret
            ' HasData is True when either data option is on, e.g. tab files only gives True.
            ExportingDataXmlTree.HasData = Settings.DoExportTabFiles OrElse Settings.DoExportDataFolder
            ExportingDataXmlTree.HasMacros = Settings.DoExportMacros
            ExportingDataXmlTree.HasFileMacros = Settings.DoExportFileMacros
            ExportingDataXmlTree.HasConfig = Settings.DoExportConfig
            ExportingDataXmlTree.HasGroup = Settings.DoExportGroup
        End If
    End Sub

    ''' <summary>
    ''' Any exception is shown to the user and the partly filled group is still returned, so the
    ''' export goes on with whatever was read.
    ''' </summary>
    Private Function GetXmlSubtreeWithGroup(ds As ProjektManagementDataStoreBL) As Xml.Group
        ' The name is preset from the in-memory group so the node is named even if reloading from
        ' the store fails.
        Dim ret As Xml.Group = New Xml.Group With {.Name = GroupToExport.Name}
        Try
            'Fill xml group structure
            Dim group = ds.GetGroup(GroupToExport.GroupID)
            ret.Name = group.Name
            ret.GroupId = group.GroupID
            group.GroupFolderReference.LazyLoad
            ' The Folder node is only created when the group has a folder, otherwise it stays
            ' Nothing.
            If group.GroupFolder IsNot Nothing Then ret.Folder = New Folder With {.Name = group.GroupFolder.Name}

            'Fill xml table structure
            GetXmlSubtreeWithTables(ret, group)

            'Fill rest
            If Settings.DoExportGroup Then
                ' Application, configuration file name, order, metadata and master data are
                ' written only when the whole group is exported.
                ret.Application = group.ApplicationFileName
                ret.Configuration = group.ConfigFileName
                ret.Order = group.Order

                GetXmlSubtreeWithGroupMetaData(ret, group)

                'Master Data
                FillXmlSubtreeWithMacros(ret, group, ds.DataStore)
                FillXmlSubtreeWithUsers(ret, group)
                FillXmlSubtreeWithUsergroups(ret, group)
                FillXmlSubtreeWithModulConfigurations(ret, group)
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Copies each metadata entry with its original ID; errors are shown and the list keeps the
    ''' entries added so far.
    ''' </summary>
    Private Sub GetXmlSubtreeWithGroupMetaData(parentNodeWithGroup As Xml.Group, sourceGroup As ManagementData.Group)
        Try
            sourceGroup.GroupMetaData.LazyLoad

            parentNodeWithGroup.GroupMetadatas = New GroupMetadatas With {.GroupMetadatas = New List(Of GroupMetadata)}
            For Each layStyleMapServiceMd In sourceGroup.GroupMetaData
                Dim layStyleMapServiceMdXml = New GroupMetadata With
                    {
                        .Key = layStyleMapServiceMd.Key,
                        .Value = layStyleMapServiceMd.Value,
                        .Category = layStyleMapServiceMd.Category,
                        .GroupMetaDataID = layStyleMapServiceMd.GroupMetaDataID
                    }
                parentNodeWithGroup.GroupMetadatas.GroupMetadatas.Add(layStyleMapServiceMdXml)
            Next
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The Tables node is always created, so the tree has an empty table list even when the group
    ''' itself is not exported.
    ''' </summary>
    Private Sub GetXmlSubtreeWithTables(parentNodeWithGroup As Xml.Group, sourceGroup As ManagementData.Group)
        Try
            parentNodeWithGroup.Tables = New Xml.Tables
            sourceGroup.Table.LazyLoad

            If Settings.DoExportGroup Then
                For Each tbl In sourceGroup.Table
                    ' Tables whose display name contains "_Styles_V" (checked with ContainsIC) are
                    ' not written to the XML.
                    If tbl.DisplayName.ContainsIC("_Styles_V") Then Continue For

                    tbl.FilePathReference.LazyLoad
                    Dim tableXml As Xml.Table = New Xml.Table(tbl.TableID.ToString, tbl.NameInternal, tbl.FileName)
                    ' File-based tables record file name and network path; otherwise the database
                    ' path, if any, is copied through Set.
                    If tbl.FilePath IsNot Nothing Then
                        tableXml.Filepath = tbl.FileName
                        tableXml.Networkpath = tbl.FilePath.NetworkPath
                    Else
                        tbl.DatabasePathReference.LazyLoad
                        If tbl.DatabasePath.IsNotNull Then
                            tableXml.Set(tbl.DatabasePath)
                        End If
                    End If
                    ' Falls back to the internal name when no alias is stored, so Aliasname is
                    ' never empty for a named table.
                    tableXml.Aliasname = If(tbl.AliasInternal.IsNotEmpty, tbl.AliasInternal, tbl.NameInternal)
                    tableXml.Schema = tbl.Schema
                    tableXml.Style = tbl.Style
                    tableXml.Thematic = tbl.Thematic
                    tableXml.Order = tbl.Order
                    tableXml.HideFlag = tbl.Hide.ToString
                    tableXml.ReadOnlyFlag = tbl.ReadOnly.ToString

                    ' The three helpers below add to these lists without creating them, so the
                    ' lists must exist before they are called.
                    tableXml.TableMetadatas = New TableMetadatas With {.TableMetadata = New List(Of TableMetadata)}
                    tableXml.ColumnMetadatas = New ColumnMetadatas With {.ColumnMetadatas = New List(Of ColumnMetadata)}
                    tableXml.ColumnInfos = New ColumnInfos With {.ColumnInfos = New List(Of ColumnInfo)}

                    GetXmlSubtreeWithTableMetaData(tableXml, tbl)
                    GetXmlSubtreeWithColumnInfo(tableXml, tbl)
                    GetXmlSubtreeWithColumnMetaData(tableXml, tbl)

                    parentNodeWithGroup.Tables.Tables.Add(tableXml)
                Next
            End If

            'At least we export one tabfile for CheckOut and File-Import
            Dim fs As ManagementData.Table = sourceGroup.Table.Where(Function(t) Not IsNothing(t.FilePath)).FirstOrDefault
            ' Both a loaded FilePath and a non-empty file name are required; a group of only
            ' database tables leaves the import fields unset.
            If fs.IsNotNull AndAlso Not String.IsNullOrEmpty(fs.FileName) Then
                fs.FilePathReference.LazyLoad
                parentNodeWithGroup.ImportFilePath = New Guid
                parentNodeWithGroup.ImportFilePath = fs.FilePath.FilePathID
                parentNodeWithGroup.ImportFilepathname = fs.FilePath.Name
                parentNodeWithGroup.ImportNetworkpath = fs.FilePath.NetworkPath
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub GetXmlSubtreeWithTableMetaData(ByVal parentNodeWithTable As Xml.Table, sourceTable As ManagementData.Table)
        Try
            sourceTable.TableMetaData.LazyLoad

            For Each tMD In sourceTable.TableMetaData
                Dim tMDXml = New TableMetadata With {
                        .TableMetadataId = tMD.TableMetaDataID,
                        .Key = tMD.Key,
                        .Value = tMD.Value,
                        .Category = tMD.Category
                    }
                parentNodeWithTable.TableMetadatas.TableMetadata.Add(tMDXml)
            Next
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub GetXmlSubtreeWithColumnInfo(ByVal parentNodeWithTable As Xml.Table, sourceTable As ManagementData.Table)
        Try
            sourceTable.ColumnInfo.LazyLoad

            ' Columns are written in SequenceNumber order; numeric and boolean fields are
            ' converted to strings with ToString.
            For Each tMC In (From t In sourceTable.ColumnInfo Order By t.SequenceNumber Select t)
                Dim tMCXml = New ColumnInfo With {
                        .ColumnInfoID = tMC.ColumnInfoID,
                        .DataType = tMC.DataType,
                        .DataTypeDecimals = tMC.DataTypeDecimals.ToString,
                        .DataTypeLength = tMC.DataTypeLength.ToString,
                        .DisplayName = tMC.DisplayName,
                        .Format = tMC.Format,
                        .HasFileLink = tMC.HasFileLink.ToString,
                        .HasHyperlink = tMC.HasHyperlink.ToString,
                        .HasPictureHeaderLink = tMC.HasPictureHeaderLink.ToString,
                        .IsForEqualitySearch = tMC.IsForEqualitySearch.ToString,
                        .IsForFileCard = tMC.IsForFileCard.ToString,
                        .IsForSearchDialog = tMC.IsForSearchDialog.ToString,
                        .IsIncludedInQuery = tMC.IsIncludedInQuery.ToString,
                        .IsPrimaryKey = tMC.IsPrimaryKey.ToString,
                        .Name = tMC.Name,
                        .SequenceNumber = tMC.SequenceNumber.ToString,
                        .Index = tMC.Index.ToString,
                        .NetType = tMC.NetType.ToString,
                        .IsSpatial = tMC.IsSpatial.ToString
                        }
                parentNodeWithTable.ColumnInfos.ColumnInfos.Add(tMCXml)
            Next
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub GetXmlSubtreeWithColumnMetaData(ByVal parentNodeWithTable As Xml.Table, sourceTable As ManagementData.Table)
        ' This load sits outside the Try, so a failure here reaches the handler in
        ' GetXmlSubtreeWithTables and ends the remaining table loop.
        sourceTable.ColumnMetaData.LazyLoad

        Try
            For Each cMD In sourceTable.ColumnMetaData
                Dim tMCXml = New ColumnMetadata With {
                        .ColumnMetaDataID = cMD.ColumnMetaDataID,
                        .Name = cMD.ColumnName,
                        .Key = cMD.Key,
                        .Value = cMD.Value
                    }
                parentNodeWithTable.ColumnMetadatas.ColumnMetadatas.Add(tMCXml)
            Next
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each group membership loads its User so the user name can be written next to the membership
    ''' ID and status.
    ''' </summary>
    Private Sub FillXmlSubtreeWithUsers(ByVal parentNodeWithGroup As Xml.Group, sourceGroup As ManagementData.Group)
        Try
            parentNodeWithGroup.Users = New AllRequiredUsers With {.User = New List(Of RequiredUser)}
            sourceGroup.GroupUser.LazyLoad

            For Each gu In sourceGroup.GroupUser
                gu.UserReference.LazyLoad

                Dim userXml = New RequiredUser With
                    {
                        .Name = gu.User.Name,
                        .GroupUserID = gu.GroupUserID,
                        .UserStatus = gu.UserStatus
                    }
                parentNodeWithGroup.Users.User.Add(userXml)
            Next
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each user-group link loads its UserGroup; the XML entry holds name, link ID, status and an
    ''' empty Users list.
    ''' </summary>
    Private Sub FillXmlSubtreeWithUsergroups(parentNodeWithGroup As Xml.Group, sourceGroup As ManagementData.Group)
        Try
            parentNodeWithGroup.UserGroups = New UserGroups With {.UserGroup = New List(Of UserGroup)}
            sourceGroup.GroupUserGroup.LazyLoad

            For Each gu In sourceGroup.GroupUserGroup
                gu.UserGroupReference.LazyLoad
                gu.UserGroup.UserUserGroup.LazyLoad

                Dim userGroupXml = New UserGroup With
                    {
                        .Name = gu.UserGroup.Name,
                        .GroupUserGroupId = gu.GroupUserGroupID,
                        .UserStatus = gu.UserStatus,
                        .Users = New Users With {.User = New List(Of Xml.User)}
                    }
                parentNodeWithGroup.UserGroups.UserGroup.Add(userGroupXml)
            Next
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' DataMax, DataShow and Sort are read with Value, so a missing value throws; the handler shows
    ''' it and later labels are not added.
    ''' </summary>
    Private Sub FillXmlSubtreeWithModulConfigurations(parentNodeWithGroup As Xml.Group, sourceGroup As ManagementData.Group)
        Try
            sourceGroup.StaticLabel.LazyLoad

            parentNodeWithGroup.ModulConfigurations = New ModulConfigurations With {.ModulConfigurations = New List(Of ModulConfiguration)}
            For Each pl In sourceGroup.StaticLabel
                Dim layStyleMapServiceMdXml = New ModulConfiguration With
                    {
                        .StaticlabelId = pl.StaticLabelID,
                        .DataMax = pl.DataMax.Value,
                        .DataSelect = pl.DataSelect,
                        .DataShow = pl.DataShow.Value,
                        .DataText = pl.DataText,
                        .MapLayer = pl.MapLayer,
                        .Sort = pl.Sort.Value
                    }
                parentNodeWithGroup.ModulConfigurations.ModulConfigurations.Add(layStyleMapServiceMdXml)
            Next
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub FillXmlSubtreeWithMacros(parentNodeWithGroup As Xml.Group, sourceGroup As ManagementData.Group, context As ManagementData.CynoDor_ProjektManagementDataStore)
        ' Without macro export the Macros node is never created and stays Nothing.
        If Not Settings.DoExportMacros Then Return

        Try
            ' Deferred query over macros joined to this group's GroupMacro rows; Count and the
            ' query in the final block run it again.
            Dim macros = From m In context.Macro
                         Join gm In context.GroupMacro On m.MacroID Equals gm.Macro.MacroID
                         Where gm.Group.GroupID = sourceGroup.GroupID
                         Select m

            parentNodeWithGroup.Macros = New Xml.Macros
            For Each mcro In macros
                Dim macroXml = New Xml.Macro With {.Id = mcro.MacroID.ToString, .Buttonpad = mcro.ButtonPad}
                Dim macroId = New Guid(macroXml.Id)
                ' Confirms the macro has a stored file path before its ID is written; Filepath
                ' stays empty otherwise and AddMacrosfilesToZip skips it.
                Dim fp = (From f In context.FilePath Join mfp In context.Macro On f.FilePathID Equals mfp.FilePath.FilePathID Where f.FilePathID = mfp.FilePath.FilePathID AndAlso mfp.MacroID = macroId Select f).ToList
                If fp.Count <> 0 Then
                    macroXml.Filepath = mcro.FilePath.FilePathID.ToString
                End If
                ' Looks up the link row between this macro and this group to keep its
                ' GroupMacroID.
                Dim gm = (From f In context.GroupMacro Join mfp In context.Macro On f.Macro.MacroID Equals mfp.MacroID Where f.Macro.MacroID = mfp.MacroID AndAlso mfp.MacroID = macroId AndAlso f.Group.GroupID = sourceGroup.GroupID Select f)
                If gm.Count <> 0 Then
                    macroXml.GroupMacroId = gm.First().GroupMacroID
                End If

                macroXml.Icon = mcro.Icon
                macroXml.Menu = mcro.Menu
                macroXml.Name = mcro.Name
                ' A missing sort value is written as an empty string, e.g. Sort 3 gives "3", no
                ' sort gives "".
                macroXml.Sort = If(mcro.Sort.HasValue, CStr(mcro.Sort.GetValueOrDefault), "")

                Dim relationMacroId = New Guid(macroXml.Id)
                ' Reads the macro's table relation; source and destination tables are loaded so
                ' their display names can be stored.
                Dim rtr = (From t In context.Macro Where t.MacroID = relationMacroId Select t.TableRelation)
                If rtr.Count <> 0 Then
                    Dim obj = rtr.FirstOrDefault()
                    If obj.IsNotNull Then
                        rtr.First().SourceTableReference.LazyLoad
                        rtr.First().DestinationTableReference.LazyLoad

                        macroXml.TableRelationId = rtr.First().TableRelationID.ToString
                        macroXml.SourceTablename = rtr.First().SourceTable.DisplayName
                        macroXml.DestinationTablename = rtr.First().DestinationTable.DisplayName
                    End If
                End If

                macroXml.Text = mcro.Text
                macroXml.Type = mcro.Type
                parentNodeWithGroup.Macros.Macros.Add(macroXml)
            Next

            ' The first macro of the group that has a file path supplies the macro import path,
            ' network path and name.
            If macros.Count > 0 Then
                Dim result = (From m In macros Where m.FilePath IsNot Nothing Select m).FirstOrDefault
                If result.IsNotNull AndAlso result.FilePath.IsNotNull Then
                    parentNodeWithGroup.ImportMacroFilePath = result.FilePath.FilePathID
                    parentNodeWithGroup.ImportMacroFilepathname = result.FilePath.Name
                    parentNodeWithGroup.ImportMacroNetworkpath = result.FilePath.NetworkPath
                End If
            End If
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty list unless macros are exported; there is no handler here, so a failure
    ''' propagates out of SetXmlTree and ExportGroup.
    ''' </summary>
    Private Function GetXmlTableRelations(context As ManagementData.CynoDor_ProjektManagementDataStore) As List(Of Xml.TableRelation)
        Dim trs = New List(Of Xml.TableRelation)
        If Not Settings.DoExportMacros Then Return trs

        Dim dsBL = New TableRelationBL(context)
        Dim ctrs = dsBL.GetTableRelations(GroupToExport)
        For Each tr In ctrs
            ' Source and destination tables are read by separate queries on the relation ID; First
            ' expects each to exist.
            Dim destTable = (From t In context.TableRelation Where t.TableRelationID = tr.TableRelationID Select t.DestinationTable).ToList
            Dim srcTable = (From t In context.TableRelation Where t.TableRelationID = tr.TableRelationID Select t.SourceTable).ToList

            Dim trsXml = New Xml.TableRelation With
                 {
                    .DestinationColumn = tr.DestinationColumn,
                    .DestinationTable = destTable.First().TableID.ToString,
                    .DestinationTablename = destTable.First().DisplayName,
                    .Id = tr.TableRelationID.ToString,
                    .MultiJoin = tr.MultiJoin,
                    .NoDeleteCascade = tr.NoDeleteCascade.GetValueOrDefault,
                    .RelationType = tr.RelationType,
                    .Sort = If(tr.Sort.HasValue, CStr(tr.Sort.Value), ""),
                    .SourceColumn = tr.SourceColumn,
                    .SourceTable = srcTable.First().TableID.ToString,
                    .SourceTablename = srcTable.First().DisplayName,
                    .Type = tr.Type
                 }

            tr.TableRelationLink.LazyLoad
            ' Relations without links are added as they are; otherwise each link records parent
            ' and child relation IDs and its order.
            If tr.TableRelationLink.IsNullOrEmpty Then
                trs.Add(trsXml)
            Else
                Dim trls = New List(Of Xml.TableRelationLink)
                For Each trl In tr.TableRelationLink
                    trl.TableRelationParentReference.LazyLoad
                    trl.TableRelationChildReference.LazyLoad

                    Dim trlXml = New Xml.TableRelationLink With
                    {
                        .TableRelationLinkID = trl.TableRelationLinkID.ToString,
                        .ParentTableRelationID = trl.TableRelationParent.TableRelationID.ToString,
                        .ChildTableRelationID = trl.TableRelationChild.TableRelationID.ToString,
                        .Order = trl.Order.Value
                    }
                    trls.Add(trlXml)
                Next
                trsXml.TableRelationLink = trls
                trs.Add(trsXml)
            End If
        Next

        Return trs

    End Function
#End Region

#Region "Zipping of files"
    ''' <summary>
    ''' True when any entry key in the collection contains "_Styles.", used to decide whether style
    ''' files from the lib folder are skipped.
    ''' </summary>
    Private Function CheckStylesinDataFolder(filestozip As Entry4ZipCollection) As Boolean
        Return (From f As KeyValuePair(Of String, Entry4Zip) In filestozip
               Where f.Key.ContainsIC("_Styles.")
               Select f).Any
    End Function

    ''' <summary>
    ''' Any zip already at the target path is deleted before the new one is written.
    ''' </summary>
    Private Sub CreateZip(zipFilename As String)
        'Delete existing zip
        InOut.DeleteFile(zipFilename)

        'create XML-File
        Dim xmlFileTemp = System.IO.Path.Combine(Globals.AppInfo.TempPath, System.IO.Path.GetFileNameWithoutExtension(zipFilename) & ".xml")
        CreateXmlFile(xmlFileTemp)

        'setup file list to zip
        Dim filestozip As Entry4ZipCollection = GetExportFiles()
        filestozip.AddFile(xmlFileTemp, "")

        'Zip it...
        Dim errors As Dictionary(Of String, Exception)
        Try
            ' Files that fail to pack come back in the dictionary and become messages, while the
            ' archive itself is still created.
            errors = Zip.Create(filestozip, zipFilename, Settings.ExportZipPassword, True)
            For Each e In errors
                Messages.Add($"Die Datei {System.IO.Path.GetFileName(e.Key).Highlight} konnte nicht exportiert werden.")
            Next
        Catch ex As UnauthorizedAccessException
            ' Missing access rights become a WarningException; every other error becomes a plain
            ' Exception with a German message.
            Throw New WarningException($"Die Geozip-Datei {zipFilename.Highlight} konnte nicht erstellt werden. Prüfen Sie bitte Ihre Zugriffsrechte.")
        Catch ex As Exception
            Throw New Exception($"Die Geozip-Datei {zipFilename.Highlight} konnte nicht korrekt erstellt werden.")
        End Try

        'remove XML-File
        InOut.DeleteFile(xmlFileTemp)
    End Sub

    ''' <summary>
    ''' Builds the file list from ExportingDataXmlTree, so SetXmlTree must have run first; it is
    ''' public and can be used without creating a zip.
    ''' </summary>
    Public Function GetExportFiles() As Entry4ZipCollection
        Dim ret As Entry4ZipCollection = New Entry4ZipCollection()

        For Each gr In ExportingDataXmlTree.Groups.GroupList
            ' Cleared per group so a lib folder found for an earlier group does not affect this
            ' one.
            LibFullPath = Nothing
            'Macros
            If Settings.DoExportFileMacros Then AddMacrosfilesToZip(gr, ret)

            'Data
            If Settings.DoExportDataFolder Then
                AddDatafilesToZip(Settings.DatafileFilter.FilteredDataFolderFiles(), ret)
            ElseIf Settings.DoExportTabFiles Then
                AddDatafilesToZip(Settings.DatafileFilter.GroupTabFiles(), ret)
            End If
            ' Computed after the data files are added, so style files in the data selection can
            ' replace those from the lib folder.
            Dim stylestab = CheckStylesinDataFolder(ret)

            'Config
            If Settings.DoExportConfig Then
                Dim configgcf = gr.Configuration
                ' Anything whose extension is not ".cfg" is treated as a gcf, e.g. "maps\city.gcf"
                ' or a name without extension gives True, "maps\city.cfg" gives False.
                Dim isgcf = Not Path.GetExtension(configgcf).IsEqual(".cfg", True)
                AddGcfOrCfgConfigToZip(gr, ret, stylestab, isgcf)
            End If
            ' Runs after the lib folder has been added, so "_Styles_V" entries are removed only
            ' when the group has a lib folder.
            CheckStyleTables(ret)
        Next

        Return ret
    End Function

    Private Sub CreateXmlFile(xmlFilename As String)
        Dim writerSettings As XmlWriterSettings = New XmlWriterSettings()
        ' Line breaks inside values are written as character entities so they survive reading the
        ' XML back.
        writerSettings.NewLineHandling = NewLineHandling.Entitize

        Dim serializer As New XmlSerializer(GetType(CynoDorData))
        Using writer As XmlWriter = XmlWriter.Create(xmlFilename, writerSettings)
            serializer.Serialize(writer, ExportingDataXmlTree)
        End Using
    End Sub

    ''' <summary>
    ''' Macro files are looked up under the network path of their stored file path and keep their
    ''' relative folder inside the zip.
    ''' </summary>
    Private Sub AddMacrosfilesToZip(group As Xml.Group, filesToZip As Entry4ZipCollection)
        Using ds = Globals.AppInfo.ProjektManagementDataStore
            For Each macro In group.Macros.Macros
                ' Macros without a stored file path have no file to add.
                If macro.Filepath = "" Then Continue For

                Dim filePathId = New Guid(macro.Filepath)
                Dim fp = (From f In ds.FilePath Where f.FilePathID = filePathId Select f.NetworkPath).ToList
                Dim fppath = fp.FirstOrDefault

                If fppath.IsNotNull Then
                    If File.Exists(Path.Combine(fppath, macro.Text)) Then
                        ' The in-zip folder is Text without the file name, e.g. "scripts\run.vbs"
                        ' gives "scripts\".
                        Dim finalpath = macro.Text.Replace(Path.GetFileName(macro.Text), "")

                        ' A file shared by several macros is added once.
                        If Not filesToZip.ContainsKey(Path.Combine(fppath, macro.Text)) Then
                            Try
                                filesToZip.AddFile(Path.Combine(fppath, macro.Text), finalpath)
                            Catch ex As Exception
                                Messages.Add($"Die Datei {Path.Combine(fppath, macro.Text).Highlight} des Makros {macro.Name.Highlight} konnte nicht exportiert werden.")
                            End Try
                        End If
                    Else
                        Messages.Add($"Die Datei {Path.Combine(fppath, macro.Text).Highlight} des Makros {macro.Name.Highlight} existiert nicht und kann daher nicht exportiert werden.")
                    End If
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Adds the configuration file, a gcf's application plugin and the lib folder named after the
    ''' configuration; paths are relative to the program path.
    ''' </summary>
    Private Sub AddGcfOrCfgConfigToZip(group As Xml.Group, filesToZip As Entry4ZipCollection, stylesExistsInDataFolder As Boolean, isgcf As Boolean)
        Dim config = group.Configuration
        If Not String.IsNullOrEmpty(config) Then
            ' The program path is the network path of the file path entry named "Programmpfad";
            ' the configuration name is relative to it.
            Dim progpath = Globals.AppInfo.ProjektManagementDataStoreBL.GetFilePath("Programmpfad").NetworkPath.ToString
            Dim configfullpath = Path.Combine(progpath, group.Configuration)
            Dim configfile = Path.GetFileName(group.Configuration)
            ' E.g. "maps\city.gcf" gives configfile "city.gcf" and configpath "maps\", the folder
            ' used inside the zip.
            Dim configpath = config.Replace(configfile, "")
            Dim configGcf = New Gcf(configfullpath)

            If isgcf Then
                Dim plugin As String
                Try
                    ' The plugin is read before the file is added, so if reading fails the gcf
                    ' itself is not added and only a message is kept.
                    plugin = configGcf.ApplicationPlugin
                    filesToZip.AddFile(Path.Combine(progpath, group.Configuration), configpath)
                Catch ex As Exception
                    Messages.Add(ex.Message)
                    plugin = String.Empty
                End Try

                If Not String.IsNullOrEmpty(plugin) Then
                    ' The plugin is resolved relative to the configuration's folder and added only
                    ' when that file exists.
                    Dim pluginPath = Path.Combine(configpath, plugin)
                    If File.Exists(Path.Combine(progpath, pluginPath)) Then filesToZip.AddFile(Path.Combine(progpath, pluginPath), configpath)
                End If
            Else
                filesToZip.AddFile(Path.Combine(progpath, group.Configuration), configpath)
            End If

            Dim libFolder As String = Path.Combine(progpath, "lib")
            Dim gcfFolder As String = Path.GetFileNameWithoutExtension(group.Configuration)
            ' E.g. "maps\city.gcf" gives LibFullPath "<program path>\lib\city" and the zip folder
            ' "lib\city".
            LibFullPath = Path.Combine(libFolder, gcfFolder)
            Dim libzipFolder = Path.Combine("lib", gcfFolder)
            CheckAndAddLibToZip(libzipFolder, stylesExistsInDataFolder, filesToZip)
        End If
    End Sub

    ''' <summary>
    ''' Each data file goes under "Data" plus its relative folder, e.g. "roads\a.tab" is placed in
    ''' "Data\roads"; a failed add only adds a message.
    ''' </summary>
    Public Sub AddDatafilesToZip(files As IEnumerable(Of DataFileInfo), filesToZip As Entry4ZipCollection)
        For Each f In files
            If Not filesToZip.ContainsKey(f.RelativePath) Then
                Try
                    filesToZip.AddFile(f.Fullname, Path.Combine("Data", Path.GetDirectoryName(f.RelativePath)))
                Catch ex As Exception
                    Messages.Add($"Die Datendatei {f.Filename.Highlight} konnte nicht exportiert werden.")
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' When the group has a lib folder, entries whose key contains "_Styles_V" are dropped from the
    ''' file list.
    ''' </summary>
    Private Sub CheckStyleTables(ByVal filestozip As Entry4ZipCollection)
        Dim stiltabs = New List(Of KeyValuePair(Of String, Entry4Zip))
        ' Entries are collected first and removed in a second loop, so the collection is not
        ' changed while the query enumerates it.
        If Directory.Exists(LibFullPath) Then
            For Each [lib] In (From f As KeyValuePair(Of String, Entry4Zip) In filestozip
                           Where f.Key.ContainsIC("_Styles_V")
                           Select f)
                stiltabs.Add([lib])
            Next

            For Each kvp In stiltabs
                filestozip.Remove(kvp.Key)
            Next
        End If
    End Sub

    ''' <summary>
    ''' libFolder is the folder name inside the zip, while LibFullPath points to the folder on disk.
    ''' </summary>
    Private Sub CheckAndAddLibToZip(libFolder As String, stylesExistsInDataFolder As Boolean, filestozip As Entry4ZipCollection)
        If Directory.Exists(LibFullPath) Then
            Dim di As DirectoryInfo = New DirectoryInfo(LibFullPath)
            ' Only files directly in the lib folder are added; subfolders are not read.
            For Each fi As FileInfo In di.GetFiles()
                ' Style files are skipped when the data selection already has "_Styles." entries,
                ' so only the data versions go into the zip.
                If fi.Name.ContainsIC("_Styles.") And stylesExistsInDataFolder Then Continue For
                filestozip.AddFile(fi.FullName, libFolder)
            Next
        End If
    End Sub
#End Region

#Region "Worker"
    ''' <summary>
    ''' Runs on the worker thread; an exception thrown here ends up in the completed event's Error
    ''' property.
    ''' </summary>
    Private Sub Worker_Export(sender As Object, e As DoWorkEventArgs)
        ExportGroup(GroupToExport, Filename)
    End Sub

    Private Sub Worker_ExportCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        ' Passes the worker's result, including any error or cancellation state, to Finished
        ' handlers unchanged.
        RaiseEvent Finished(Me, e)
    End Sub
#End Region
End Class
End Namespace
