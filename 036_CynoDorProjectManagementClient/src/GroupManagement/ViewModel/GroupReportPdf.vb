' Builds a PDF report of data groups from a tree of folder and group items, writes every row into
' one six-column table and then opens the finished file. CreateReport prepares the document and
' column widths, and AddToReport walks the items recursively, going into folders with a longer
' folder path. For each group it reloads the group through GroupAndFolderBL and writes a folder
' header when the path changes. It then writes a name row and four sections (tables, rights,
' configuration, managers), separated by empty rows. Each section method lazy-loads the related
' entities it reads before it writes its rows.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.SharedUI.ViewModel
Imports iTextSharp.text
Imports iTextSharp.text.pdf.draw
Imports iTextSharp.text.pdf
Imports System.Xml.Linq

Namespace GroupManagement.ViewModel
Public Class GroupReportPdf
    Inherits PdfReportBase

    ''' <summary>
    ''' Writes the report to a temporary file and opens it with the viewer the system associates
    ''' with that file.
    ''' </summary>
    Public Sub CreateReport(items As List(Of BaseGroupTreeViewItem), folderHierarchy As String)
        Dim baseFilename = Tempfile("Gruppen_Report")
        Dim doc As Document = CreatePdfDoc(baseFilename)

        ' Set before the table is created because AddToReport passes this inherited field to
        ' AddHeader as the span of a folder header.
        TableColumnsCount = 6

        Dim table As PdfPTable = New PdfPTable(TableColumnsCount)
        table.WidthPercentage = 100
        ' The relative widths 1:1:2:6:6:6 add up to 22. The three narrow leading columns take 4/22
        ' (about 18%) of the page width, and each wide column takes 6/22 (about 27%).
        Dim relativeWidths As List(Of Single) = New List(Of Single)
        relativeWidths.Add(1F)
        relativeWidths.Add(1F)
        relativeWidths.Add(2F)
        relativeWidths.Add(6F)
        relativeWidths.Add(6F)
        relativeWidths.Add(6F)
        table.SetWidths(relativeWidths.ToArray)
        AddToReport(items, folderHierarchy, table)
        ' The table is added only after every row exists. Closing the document finishes the file
        ' before it is opened.
        doc.Add(table)
        doc.Close()
        System.Diagnostics.Process.Start(baseFilename)
    End Sub

    ''' <summary>
    ''' PdfPTable fills cells left to right and wraps after six columns. Every row written here and
    ''' in the section methods must therefore fill six columns, or all later rows shift.
    ''' </summary>
    Private Sub AddToReport(items As IEnumerable(Of BaseGroupTreeViewItem), folderHierarchy As String, pdfTable As PdfPTable)
        ' Each recursive call has its own lastFolder, which starts empty. Root groups with an
        ' empty path get no header, and a folder's header is written once, before its first group.
        Dim lastFolder = String.Empty
        ' One business-logic object serves all groups at this level. Each recursive call into a
        ' subfolder opens and disposes its own.
        Using manager = New GroupAndFolderBL(ApplicationInfo.GetInfo.ProjektManagementDataStore)
            For Each item In items

                item.LoadChildrenIfNotLoaded()

                Dim mainFolderTreeViewItem = TryCast(item, GroupFolderTreeViewItem)
                If mainFolderTreeViewItem.IsNotNull Then
                    mainFolderTreeViewItem.LoadChildrenIfNotLoaded()
                    ' Subfolder paths join with the path separator: folder "Sub" under "Root"
                    ' becomes "Root\Sub". That joined path is the header text for the groups
                    ' inside.
                    AddToReport(mainFolderTreeViewItem.Children.Select(Function(c) TryCast(c, BaseGroupTreeViewItem)), IO.Path.Combine(folderHierarchy, mainFolderTreeViewItem.Name), pdfTable)
                Else
                    Dim dataGroupTreeViewItem = TryCast(item, GroupTreeViewItem)

                    If dataGroupTreeViewItem.IsNotNull Then

                        ' The group is read again from the data store by its ID rather than taken
                        ' from the tree item. The sections therefore use the stored data and its
                        ' lazy-loadable relations.
                        Dim reportedGroup = manager.GetGroup(dataGroupTreeViewItem.Group.GroupID)

                        If folderHierarchy <> lastFolder Then
                            AddHeader(pdfTable, folderHierarchy, TableColumnsCount)
                            pdfTable.AddCell(EmptyRowCell)
                            lastFolder = folderHierarchy
                        End If

                        ' An empty leading cell plus a name cell spanning five columns fills the
                        ' six-column row.
                        pdfTable.AddCell(EmptyCell())
                        Dim groupHeaderCell = GetSHader1Cell(reportedGroup.Name)
                        groupHeaderCell.Colspan = 5
                        pdfTable.AddCell(groupHeaderCell)
                        pdfTable.AddCell(EmptyRowCell)
                        ' Sections appear in a fixed order, each followed by an empty row, and two
                        ' empty rows end the group.
                        AddGroupTablesToReport(reportedGroup, pdfTable) 'Tabellen
                        pdfTable.AddCell(EmptyRowCell)
                        AddGroupRightsToReport(reportedGroup, pdfTable) 'Rechte
                        pdfTable.AddCell(EmptyRowCell)
                        AddGroupConfigToReport(reportedGroup, pdfTable) 'Konfig
                        pdfTable.AddCell(EmptyRowCell)
                        AddGroupManagerToReport(reportedGroup, pdfTable) 'Manager
                        pdfTable.AddCell(EmptyRowCell)
                        pdfTable.AddCell(EmptyRowCell)
                    End If
                End If
            Next
        End Using
    End Sub

#Region "Add Report Sections"

    ''' <summary>
    ''' A table goes in the file list if it has a FilePath or a non-empty FileName, and in the
    ''' server list if it has a DatabasePath. A table with both appears in both lists.
    ''' </summary>
    Private Sub AddGroupTablesToReport(reportedGroup As Group, pdfTable As PdfPTable)
        ' The table collection and each table's path references are loaded before the filters
        ' below read FilePath and DatabasePath.
        reportedGroup.Table.LazyLoad
        For Each tbl In reportedGroup.Table
            tbl.FilePathReference.LazyLoad
            tbl.DatabasePathReference.LazyLoad
        Next
        AddHeader2(pdfTable, "Tabellen")
        Dim tablesFile = reportedGroup.Table.Where(Function(tbl) Not tbl.FilePath Is Nothing OrElse Not String.IsNullOrEmpty(tbl.FileName)).ToList
        Dim tablesDatabase = reportedGroup.Table.Where(Function(tbl) Not tbl.DatabasePath Is Nothing).ToList

        ' The fallback message is written only when both lists are empty. Otherwise a sub-header
        ' is written for each list that has entries.
        If tablesFile.Count = 0 AndAlso tablesDatabase.Count = 0 Then
            pdfTable.AddCell(EmptyCell)
            pdfTable.AddCell(GetStandartCell("Der Datengruppe sind keine Tabellen zugewiesen.", 5))
        Else
            If tablesFile.Count > 0 Then
                pdfTable.AddCell(EmptyRowCell)
                pdfTable.AddCell(EmptyCell(3))
                pdfTable.AddCell(GetSHader2Cell("Dateitabellen"))
                pdfTable.AddCell(GetSHader2Cell("Pfad"))
                pdfTable.AddCell(EmptyCell)
                For Each tbl In tablesFile
                    pdfTable.AddCell(EmptyCell(3))
                    pdfTable.AddCell(GetStandartCell(tbl.DisplayName))
                    ' The path shows the FilePath name and the file name joined by a backslash,
                    ' for example "Share" and "a.dbf" give "Share\a.dbf". With no FilePath it
                    ' reads "Unbekannt\" followed by the file name.
                    pdfTable.AddCell(GetStandartCell((If(tbl.FilePath.IsNotNull, tbl.FilePath.Name, "Unbekannt") & "\" & tbl.FileName), 2))
                Next
            End If
            If tablesDatabase.Count > 0 Then
                pdfTable.AddCell(EmptyRowCell)
                pdfTable.AddCell(EmptyCell(3))
                pdfTable.AddCell(GetSHader2Cell("Servertabellen"))
                pdfTable.AddCell(GetSHader2Cell("Pfad"))
                pdfTable.AddCell(EmptyCell)
                For Each tbl In tablesDatabase
                    pdfTable.AddCell(EmptyCell(3))
                    pdfTable.AddCell(GetStandartCell(tbl.DisplayName))
                    ' A server path shows as "name: server | database", or "Unbekannt" when no
                    ' DatabasePath is set.
                    pdfTable.AddCell(GetStandartCell(If(tbl.DatabasePath.IsNotNull, tbl.DatabasePath.Name & ": " & tbl.DatabasePath.ServerName & " | " & tbl.DatabasePath.DatabaseName, "Unbekannt"), 2))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists user-group and single-user assignments in two blocks, each sorted by UserStatus. The
    ''' user and user-group references are loaded first so that Name can be read.
    ''' </summary>
    Private Sub AddGroupRightsToReport(reportedGroup As Group, pdfTable As PdfPTable)
        reportedGroup.GroupUserGroup.LazyLoad
        For Each gug In reportedGroup.GroupUserGroup
            gug.UserGroupReference.LazyLoad
        Next

        reportedGroup.GroupUser.LazyLoad
        For Each gu In reportedGroup.GroupUser
            gu.UserReference.LazyLoad
        Next

        AddHeader2(pdfTable, "Rechte")
        ' The no-users message appears only when neither collection has entries.
        If reportedGroup.GroupUserGroup.Count = 0 AndAlso reportedGroup.GroupUser.Count = 0 Then
            pdfTable.AddCell(EmptyCell)
            pdfTable.AddCell(GetStandartCell("Der Datengruppe sind keine Benutzer zugewiesen.", 5))
        Else
            If reportedGroup.GroupUserGroup.Count > 0 Then
                pdfTable.AddCell(EmptyRowCell)
                pdfTable.AddCell(EmptyCell(3))
                pdfTable.AddCell(GetSHader2Cell("Art"))
                pdfTable.AddCell(GetSHader2Cell("Benutzergruppen"))
                ' The user-group block has no license column, so an empty cell takes the sixth
                ' column's place.
                pdfTable.AddCell(EmptyCell(1))
                Dim result = reportedGroup.GroupUserGroup.OrderBy(Function(x) x.UserStatus)
                For i = 0 To result.Count() - 1
                    pdfTable.AddCell(EmptyCell(3))
                    pdfTable.AddCell(GetStandartCell(TranslateGroupStatus(result(i).UserStatus)))
                    pdfTable.AddCell(GetStandartCell(result(i).UserGroup.Name))
                    pdfTable.AddCell(EmptyCell(1))
                Next
            End If
            If reportedGroup.GroupUser.Count > 0 Then
                pdfTable.AddCell(EmptyRowCell)
                pdfTable.AddCell(EmptyCell(3))
                pdfTable.AddCell(GetSHader2Cell("Art"))
                pdfTable.AddCell(GetSHader2Cell("Benutzer"))
                pdfTable.AddCell(GetSHader2Cell("Lizenz"))
                Dim result = reportedGroup.GroupUser.OrderBy(Function(x) x.UserStatus)
                For i = 0 To result.Count() - 1
                    pdfTable.AddCell(EmptyCell(3))
                    pdfTable.AddCell(GetStandartCell(TranslateGroupStatus(result(i).UserStatus)))
                    pdfTable.AddCell(GetStandartCell(result(i).User.Name))
                    ' Only single users get a license text, built by the inherited
                    ' GetUserLicenseString.
                    pdfTable.AddCell(GetStandartCell(GetUserLicenseString(result(i).User)))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the group's default application and GCF, then the per-user overrides stored as XML in
    ''' metadata. A fallback message is written only if neither produced a row.
    ''' </summary>
    Private Sub AddGroupConfigToReport(reportedGroup As Group, pdfTable As PdfPTable)
        AddHeader2(pdfTable, "Konfiguration")
        Dim fileadded = False
        ' The default row depends only on ApplicationFileName being non-empty. ConfigFileName is
        ' printed as it is, even when empty.
        If Not String.IsNullOrEmpty(reportedGroup.ApplicationFileName) AndAlso Not String.IsNullOrEmpty(reportedGroup.ApplicationFileName) Then
            pdfTable.AddCell(EmptyRowCell)
            pdfTable.AddCell(EmptyCell(3))
            pdfTable.AddCell(GetSHader2Cell("Standard-Anwendung"))
            pdfTable.AddCell(GetSHader2Cell("Standard-GCF"))
            pdfTable.AddCell(EmptyCell(1))
            pdfTable.AddCell(EmptyCell(3))
            pdfTable.AddCell(GetStandartCell(reportedGroup.ApplicationFileName))
            pdfTable.AddCell(GetStandartCell(reportedGroup.ConfigFileName))
            pdfTable.AddCell(EmptyCell(1))
            fileadded = True
        End If
        reportedGroup.GroupMetaData.LazyLoad
        If reportedGroup.GroupMetaData.Count > 0 Then
            For Each meta In reportedGroup.GroupMetaData
                ' Only metadata with the key "OverridesGroupSetting" is read. Its value must be
                ' well-formed XML, because XElement.Parse throws otherwise.
                If meta.Key = "OverridesGroupSetting" Then
                    Dim xmlDoc As XElement = XElement.Parse(meta.Value)

                    If Not xmlDoc Is Nothing AndAlso xmlDoc.HasElements Then
                        ' addHeader is reset for each matching metadata entry, so each such entry
                        ' writes its own column header before its first known user.
                        Dim addHeader As Boolean = True
                        For Each ov As XElement In xmlDoc.Nodes()
                            ' The UserID attribute must hold a GUID string, or the Guid
                            ' constructor throws and the report stops.
                            Dim userId = New Guid(GetAttribute(ov, "UserID"))
                            Dim user As User
                            ' A new data-store object is opened and disposed for every override
                            ' element to look up its user.
                            Using projectBl = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
                                user = projectBl.GetUser(userId)
                            End Using
                            ' Overrides whose user is not found are skipped. If none are found, no
                            ' header is written and fileadded keeps its earlier value.
                            If Not user Is Nothing Then
                                If addHeader Then
                                    pdfTable.AddCell(EmptyRowCell)
                                    pdfTable.AddCell(EmptyCell(3))
                                    pdfTable.AddCell(GetSHader2Cell("Benutzer-Anwendung"))
                                    pdfTable.AddCell(GetSHader2Cell("Benutzer-GCF"))
                                    pdfTable.AddCell(GetSHader2Cell("Benutzer"))
                                    addHeader = False
                                    fileadded = True
                                End If
                                pdfTable.AddCell(EmptyCell(3))
                                pdfTable.AddCell(GetStandartCell(GetAttribute(ov, "Application")))
                                pdfTable.AddCell(GetStandartCell(GetAttribute(ov, "Configuration")))
                                pdfTable.AddCell(GetStandartCell(user.Name))
                            End If
                        Next
                    End If
                End If
            Next
        End If

        If Not fileadded Then
            pdfTable.AddCell(EmptyCell)
            pdfTable.AddCell(GetStandartCell("Für die Datengruppe ist keine Anwendung und GCF definiert.", 5))
        End If
    End Sub

    ''' <summary>
    ''' Lists the group's managers sorted by type, then name, with their exclusive user groups and
    ''' users. All macro, user and user-group references are loaded first so that names can be read.
    ''' </summary>
    Private Sub AddGroupManagerToReport(reportedGroup As Group, pdfTable As PdfPTable)
        reportedGroup.GroupMacro.LazyLoad
        For Each gm In reportedGroup.GroupMacro
            gm.MacroReference.LazyLoad
            gm.Macro.MacroUser.LazyLoad
            For Each mu In gm.Macro.MacroUser
                mu.UserReference.LazyLoad
            Next
            gm.Macro.MacroUserGroup.LazyLoad
            For Each mu In gm.Macro.MacroUserGroup
                mu.UserGroupReference.LazyLoad
            Next
        Next
        AddHeader2(pdfTable, "Manager")
        If reportedGroup.GroupMacro.Count > 0 Then
            pdfTable.AddCell(EmptyRowCell)
            pdfTable.AddCell(EmptyCell(3))
            pdfTable.AddCell(GetSHader2Cell("Managername"))
            pdfTable.AddCell(GetSHader2Cell("Typ"))
            pdfTable.AddCell(GetSHader2Cell("Exklusive Benutzer"))
            For Each gm In reportedGroup.GroupMacro.OrderBy(Function(x) x.Macro.Type).ThenBy(Function(x) x.Macro.Name)
                pdfTable.AddCell(EmptyCell(3))
                pdfTable.AddCell(GetStandartCell(gm.Macro.Name))
                ' The macro type value is turned into MacroTypeEnum, and that enum value is what
                ' the cell shows.
                pdfTable.AddCell(GetStandartCell(CType(CShort(gm.Macro.Type.Value), MacroTypeEnum)))
                Dim exclusiveNameList = New StringBuilder
                ' Exclusive names list user groups first, then users, each followed by ", ".
                For Each gug In gm.Macro.MacroUserGroup
                    exclusiveNameList.Append(gug.UserGroup.Name).Append(", ")
                Next
                For Each gu In gm.Macro.MacroUser
                    exclusiveNameList.Append(gu.User.Name).Append(", ")
                Next
                ' Removes the trailing ", ", so "Admins, Anna, " becomes "Admins, Anna". An empty
                ' list stays empty and is not touched.
                If exclusiveNameList.Length > 0 Then exclusiveNameList.Remove(exclusiveNameList.Length - 2, 2)
                pdfTable.AddCell(GetStandartCell(exclusiveNameList.ToString))
            Next
        Else
            pdfTable.AddCell(EmptyCell)
            pdfTable.AddCell(GetStandartCell("Für die Datengruppe sind keine Manager definiert.", 5))
        End If
    End Sub

#End Region

End Class
End Namespace
