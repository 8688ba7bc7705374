' Builds two German-language PDF rights reports with iTextSharp: one per user group and one per
' user. Each report is written to a temp file, closed, and then opened through Process.Start. Both
' public methods lay all content into a single six-column PdfPTable. The first, narrow column
' stays empty as an indent, so the column spans of the cells added for each row must add up to
' six. The header helpers and TryToAddOverrideSettings append cells to that same table, and the
' caller is responsible for keeping rows aligned. For the user report, GetFullyLoadedUserRights
' preloads the related entities inside a data-store scope and wraps each user in UserRights before
' any row is written.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Windows
Imports CynoDor.Project.Management.Client.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Linq
Imports System.Text
Imports System.Xml.Linq

Namespace UserManagement.ViewModel
#Region "UserRightsREportPdf"

    ''' <summary>
    ''' Creates pdf reports of the rights of users and user groups.
    ''' </summary>
    Public Class UserRightsReportPdf
        Inherits PdfReportBase

        ''' <summary>
        ''' Writes one block per user group, in the order the data store returns them: a name
        ''' header, then the member list, the data-group rights, and the assigned managers. A
        ''' Nothing or empty ID list means every user group is reported.
        ''' </summary>
        Public Sub CreateUserGroupRightsPdf(uGrpsList As List(Of Guid))
            Dim fname As String = Tempfile("Benutzergruppen_Report")
            Dim doc As Document = CreatePdfDoc(fname)

            ' TableColumnsCount is inherited state, and the table and the group headers below are
            ' sized from it, so it must be set before the table is created.
            TableColumnsCount = 6
            Dim table As New PdfPTable(TableColumnsCount)
            table.WidthPercentage = 100.0F

            ' Relative widths 1:3:5:3:5:5 add up to 22, so the indent column takes about 1/22, or
            ' 4.5 %, of the page width.
            Dim widths As New List(Of Single)
            widths.Add(1.0F)
            widths.Add(3.0F)
            widths.Add(5.0F)
            widths.Add(3.0F)
            widths.Add(5.0F)
            widths.Add(5.0F)
            table.SetWidths(widths.ToArray())

            Dim ugrplist As New List(Of UserGroup)
            Using blMan As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                If uGrpsList IsNot Nothing AndAlso uGrpsList.Count > 0 Then
                    ugrplist = blMan.GetUserGroups(uGrpsList, True, True, True)
                Else
                    ' With no IDs given, all groups are first listed only to collect their IDs and
                    ' are then fetched again through the same overload as the explicit-ID branch,
                    ' so both branches receive groups loaded the same way.
                    Dim uList As List(Of UserGroup) = blMan.GetUserGroups()
                    Dim uGrpIDsList As List(Of Guid) = (From g In uList Select g.UserGroupID).ToList
                    ugrplist = blMan.GetUserGroups(uGrpIDsList, True, True, True)
                End If
            End Using

            For Each grp As UserGroup In ugrplist
                AddHeader(table, grp.Name, TableColumnsCount)
                table.AddCell(EmptyRowCell)
                AddHeader2(table, "Benutzer")

                Dim uusgr As List(Of UserUserGroup) = grp.UserUserGroup.ToList
                ' Members are sorted by user name and joined into one text, for example "Anna",
                ' "Ben", "Carl" becomes "Anna, Ben, Carl", with no separator after the last name.
                Dim uorderedUsgr As IOrderedEnumerable(Of UserUserGroup) = uusgr.OrderBy(Function(x) x.User.Name)

                If uorderedUsgr.Count() > 0 Then
                    table.AddCell(EmptyRowCell)
                    Dim stb As New StringBuilder()
                    For i = 0 To uorderedUsgr.Count() - 1
                        stb.Append(uorderedUsgr(i).User.Name)
                        If i < uorderedUsgr.Count() - 1 Then
                            stb.Append(", ")
                        End If
                    Next

                    table.AddCell(EmptyCell)

                    ' The indent cell plus this cell spanning five columns fill exactly one
                    ' six-column row.
                    Dim userCell As PdfPCell = GetStandartCell(stb.ToString())
                    userCell.Colspan = 5

                    table.AddCell(userCell)
                Else
                    table.AddCell(EmptyCell)
                    table.AddCell(GetStandartCell("Die Benutzergruppe ist leer.", 5))
                End If

                table.AddCell(EmptyRowCell)

                AddHeader2(table, "Datengruppen")

                Dim stmp As List(Of GroupUserGroup) = grp.GroupUserGroup.ToList
                ' Data groups without a folder sort with an empty folder name, so they come before
                ' all foldered groups. Within a folder they are ordered by group name.
                Dim orderedDg As IOrderedEnumerable(Of GroupUserGroup) =
                    stmp.OrderBy(Function(x) If(x.Group.GroupFolder Is Nothing, "", x.Group.GroupFolder.Name)).
                    ThenBy(Function(x) x.Group.Name)

                If orderedDg.Count() > 0 Then
                    AddDatagroupsContentHeader(table)
                Else
                    table.AddCell(EmptyCell)
                    table.AddCell(GetStandartCell("Der Benutzergruppe sind keine Rechte an Datengruppen zugewiesen.", 5))
                End If

                ' Each data-group row has six cells: indent, folder name or blank, group name,
                ' translated status, application file, and configuration file.
                For Each dg As GroupUserGroup In orderedDg

                    table.AddCell(EmptyCell)

                    If dg.Group.GroupFolder IsNot Nothing Then
                        table.AddCell(GetStandartCell(dg.Group.GroupFolder.Name))
                    Else
                        table.AddCell(GetStandartCell(""))
                    End If

                    table.AddCell(GetStandartCell(dg.Group.Name))
                    ' Here the stored status number is cast straight to GroupUserState, whereas
                    ' the user report passes it through GetGroupStatus.
                    table.AddCell(GetStandartCell(TranslateGroupStatus(CType(dg.UserStatus, GroupUserState))))
                    table.AddCell(GetStandartCell(dg.Group.ApplicationFileName))
                    table.AddCell(GetStandartCell(dg.Group.ConfigFileName))

                Next

                table.AddCell(EmptyRowCell)
                AddHeader2(table, "Manager")

                Dim userMacros As List(Of MacroUserGroup) = grp.MacroUserGroup.ToList

                ' The manager column header is indent, folder, group, type, and a two-column
                ' "Name" cell, which together give six columns.
                If userMacros.Count > 0 Then
                    table.AddCell(EmptyRowCell)
                    table.AddCell(EmptyCell)
                    table.AddCell(GetSHader2Cell("Ordner"))
                    table.AddCell(GetSHader2Cell("Gruppe"))
                    table.AddCell(GetSHader2Cell("Typ"))
                    Dim LastCell = GetSHader2Cell("Name")
                    LastCell.Colspan = 2
                    table.AddCell(LastCell)
                Else
                    table.AddCell(EmptyCell)
                    table.AddCell(GetStandartCell("Der Benutzergruppe sind keine Rechte an Managern zugewiesen.", 5))
                End If

                ' Managers are sorted by type and then by name. Only the first GroupMacro's group
                ' is shown. Without any GroupMacro, two empty cells take the place of folder and
                ' group so the row stays six cells wide.
                For Each mg As MacroUserGroup In userMacros.OrderBy(Function(x) x.Macro.Type).ThenBy(Function(x) x.Macro.Name)

                    Dim gMacros As List(Of GroupMacro) = mg.Macro.GroupMacro.ToList

                    table.AddCell(EmptyCell)
                    If gMacros.Count > 0 Then
                        If gMacros(0).Group.GroupFolder IsNot Nothing Then
                            table.AddCell(GetStandartCell(gMacros(0).Group.GroupFolder.Name))
                        Else
                            table.AddCell(GetStandartCell(""))
                        End If
                        table.AddCell(GetStandartCell(gMacros(0).Group.Name))
                    Else
                        table.AddCell(EmptyCell)
                        table.AddCell(EmptyCell)
                    End If
                    table.AddCell(GetStandartCell(CType(mg.Macro.Type, MacroTypeEnum)))
                    table.AddCell(GetStandartCell(mg.Macro.Name))
                    ' This fills the sixth column, which the "Name" header covers through its span
                    ' of two.
                    table.AddCell(EmptyCell)
                Next
                table.AddCell(EmptyRowCell)
            Next

            ' The table is added only after all groups are written. The document must be closed
            ' before Process.Start so the file is complete when the default viewer opens it.
            doc.Add(table)
            doc.Close()

            Process.Start(fname)
        End Sub

        ''' <summary>
        ''' Creates a pdf document with the rights of the given users.
        ''' </summary>
        ''' <param name="openusers">IDs of the users that should be exported; all users if the list is empty.</param>
        Public Sub CreateUserRightsPdf(openusers As List(Of Guid))
            Dim fname As String = Tempfile("Benutzer_Report")
            Dim doc As Document = CreatePdfDoc(fname)

            TableColumnsCount = 6
            Dim table As New PdfPTable(TableColumnsCount)
            table.WidthPercentage = 100.0F

            ' Relative widths 1:3:4:5:4:5 also add up to 22. The wider fourth column holds the
            ' "user group - status" text of inherited rows.
            Dim widths As New List(Of Single)
            widths.Add(1.0F)
            widths.Add(3.0F)
            widths.Add(4.0F)
            widths.Add(5.0F)
            widths.Add(4.0F)
            widths.Add(5.0F)
            table.SetWidths(widths.ToArray())

            ' The per-user data is fully loaded before any rows are written. An empty ID list
            ' yields all users, but the list itself must not be Nothing, because the loader reads
            ' its Count.
            Dim uRightsList As List(Of UserRights) = GetFullyLoadedUserRights(openusers).ToList

            For Each uRights In uRightsList

                'User Header 
                AddHeader(table, uRights.User.Name, TableColumnsCount)

                ' The interpolation produces "Lizenzart: " followed by the license text, in one
                ' cell spanning the whole row.
                Dim cell As PdfPCell = GetStandartCell($"{"Lizenzart:"} {GetUserLicenseString(uRights.User)}")
                cell.Colspan = 6
                table.AddCell(cell)

                table.AddCell(EmptyRowCell)

                'Datengruppen
                AddHeader2(table, "Datengruppen")

                ' cont records whether the data-group column header has been written. It is shared
                ' by the inherited and the direct loops so the header appears once, before the
                ' first row of either kind.
                Dim cont As Boolean = False
                For Each ug As UserUserGroup In uRights.User.UserUserGroup
                    ' Rights inherited through user groups are written in italics, and their
                    ' status column names the granting user group, for example "Admins - "
                    ' followed by the translated status. A group reachable through two user groups
                    ' appears once for each.
                    For Each dg As GroupUserGroup In ug.UserGroup.GroupUserGroup.OrderBy(Function(x) GetNamePath(x.Group.GroupFolder)).ThenBy(Function(x) x.Group.Name)

                        If Not cont Then
                            AddDatagroupsContentHeader(table)
                            cont = True
                        End If

                        table.AddCell(EmptyCell)
                        table.AddCell(GetItalicCell(GetNamePath(dg.Group.GroupFolder)))
                        table.AddCell(GetItalicCell(dg.Group.Name))
                        table.AddCell(GetItalicCell($"{dg.UserGroup.Name} - {TranslateGroupStatus(GetGroupStatus(dg.UserStatus))}"))

                        ' When an override for this user exists, TryToAddOverrideSettings supplies
                        ' the last two cells. Otherwise the group's own application and
                        ' configuration files do, so each row always ends with exactly two more
                        ' cells.
                        Dim foundOverrideSettings As Boolean = False
                        TryToAddOverrideSettings(dg.Group.GroupMetaData.ToList(), uRights.User.UserID, table, foundOverrideSettings, True)

                        If Not foundOverrideSettings Then
                            table.AddCell(GetItalicCell(dg.Group.ApplicationFileName))
                            table.AddCell(GetItalicCell(dg.Group.ConfigFileName))
                        End If
                    Next
                Next

                ' Directly assigned data groups use the standard font, so in the PDF they can be
                ' told apart from the italic inherited rows.
                For Each dg As GroupUser In uRights.User.GroupUser.OrderBy(Function(x) GetNamePath(x.Group.GroupFolder)).ThenBy(Function(x) x.Group.Name)
                    If Not cont Then
                        AddDatagroupsContentHeader(table)
                        cont = True
                    End If

                    table.AddCell(EmptyCell)
                    table.AddCell(GetStandartCell(GetNamePath(dg.Group.GroupFolder)))
                    table.AddCell(GetStandartCell(dg.Group.Name))
                    table.AddCell(GetStandartCell(TranslateGroupStatus(GetGroupStatus(dg.UserStatus))))

                    Dim foundOverrideSettings As Boolean = False
                    TryToAddOverrideSettings(dg.Group.GroupMetaData.ToList(), uRights.User.UserID, table, foundOverrideSettings, False)

                    If Not foundOverrideSettings Then
                        table.AddCell(GetStandartCell(dg.Group.ApplicationFileName))
                        table.AddCell(GetStandartCell(dg.Group.ConfigFileName))
                    End If
                Next

                ' The placeholder text is written only if neither loop produced a row.
                If Not cont Then
                    table.AddCell(EmptyCell)
                    table.AddCell(GetStandartCell("Dem Benutzer sind keine Rechte an Datengruppen zugewiesen.", 5))
                End If

                table.AddCell(EmptyRowCell)
                AddHeader2(table, "Collections")

                'Collections
                If uRights.User.GroupCollection.Count > 0 Then
                    table.AddCell(EmptyRowCell)
                    table.AddCell(EmptyCell)
                    table.AddCell(GetSHader2Cell("Name"))
                    table.AddCell(GetSHader2Cell("Gruppen"))
                    table.AddCell(EmptyCell)
                    table.AddCell(EmptyCell)
                    table.AddCell(EmptyCell)
                Else
                    table.AddCell(EmptyCell)
                    table.AddCell(GetStandartCell("Dem Benutzer sind keine Collections zugewiesen.", 5))
                End If

                ' Each collection row is indent, collection name, and a four-column cell listing
                ' its group names joined by ", ". The cell variable from the license row is reused
                ' for this.
                For Each coll As GroupCollection In uRights.User.GroupCollection
                    table.AddCell(EmptyCell)
                    table.AddCell(GetStandartCell(coll.Name))
                    Dim nameColl As New StringBuilder()
                    For i = 0 To coll.GroupCollectionGroup.Count - 1
                        nameColl.Append(coll.GroupCollectionGroup(i).Group.Name)
                        If i < coll.GroupCollectionGroup.Count - 1 Then
                            nameColl.Append(", ")
                        End If
                    Next
                    cell = GetStandartCell(nameColl.ToString())
                    cell.Colspan = 4
                    table.AddCell(cell)
                Next

                table.AddCell(EmptyRowCell)
                AddHeader2(table, "Manager")

                'managers
                cont = False
                ' Rows labelled "Allgemein" come first. Macros without any GroupMacro get the
                ' primary sort key 0, so a group-less macro of type 3 precedes a grouped macro of
                ' type 1. After that come folder name of the first group, type, and name.
                For Each m As Macro In uRights.CommonMacros.OrderBy(Function(x) If(x.GroupMacro.Count() = 0, 0, x.Type)).
                            ThenBy(Function(x) If(x.GroupMacro.Count <> 0 AndAlso x.GroupMacro.First.Group IsNot Nothing AndAlso x.GroupMacro.First.Group.GroupFolder IsNot Nothing, x.GroupMacro.First.Group.GroupFolder.Name, "")).
                            ThenBy(Function(x) x.Type).ThenBy(Function(x) x.Name)

                    ' cont was reset to False above, so the manager header is written once, before
                    ' the first row from any of the three manager sources.
                    If Not cont Then
                        AddManagerContentHeader(table)
                        cont = True
                    End If

                    table.AddCell(EmptyCell)
                    If m.GroupMacro.Count() = 0 Then
                        table.AddCell(GetItalicCell(""))
                        table.AddCell(GetItalicCell(""))
                    Else
                        If m.GroupMacro.First.Group.GroupFolder IsNot Nothing Then
                            table.AddCell(GetItalicCell(m.GroupMacro.First.Group.GroupFolder.Name))
                        Else
                            table.AddCell(GetItalicCell(""))
                        End If
                        table.AddCell(GetItalicCell(m.GroupMacro.First.Group.Name))
                    End If
                    table.AddCell(GetItalicCell(CType(m.Type, MacroTypeEnum)))
                    table.AddCell(GetItalicCell(m.Name))
                    table.AddCell(GetItalicCell("Allgemein"))
                Next

                ' Managers granted through user groups are italic and carry the user group name in
                ' the last column. A manager shared by several of the user's groups appears once
                ' per group.
                For Each ug As UserUserGroup In uRights.User.UserUserGroup
                    For Each m As MacroUserGroup In ug.UserGroup.MacroUserGroup.OrderBy(Function(x) x.Macro.Type).ThenBy(
                        Function(x) x.Macro.Name)

                        If Not cont Then
                            AddManagerContentHeader(table)
                            cont = True
                        End If

                        table.AddCell(EmptyCell)
                        If m.Macro.GroupMacro.Count() = 0 Then
                            table.AddCell(GetItalicCell(""))
                            table.AddCell(GetItalicCell(""))
                        Else
                            If m.Macro.GroupMacro.First.Group.GroupFolder IsNot Nothing Then
                                table.AddCell(GetItalicCell(m.Macro.GroupMacro.First.Group.GroupFolder.Name))
                            Else
                                table.AddCell(GetItalicCell(""))
                            End If
                            table.AddCell(GetItalicCell(m.Macro.GroupMacro.First.Group.Name))
                        End If
                        table.AddCell(GetItalicCell(CType(m.Macro.Type, MacroTypeEnum)))
                        table.AddCell(GetItalicCell(m.Macro.Name))
                        table.AddCell(GetItalicCell(ug.UserGroup.Name))
                    Next
                Next

                ' Managers assigned to the user personally are written in the standard font and
                ' labelled "Exklusiv", after the general and the group-granted rows.
                For Each m As MacroUser In uRights.User.MacroUser.OrderBy(Function(x) x.Macro.Type).ThenBy(Function(x) x.Macro.Name)

                    If Not cont Then
                        AddManagerContentHeader(table)
                        cont = True
                    End If

                    table.AddCell(EmptyCell)
                    If m.Macro.GroupMacro.Count() = 0 Then
                        table.AddCell(GetStandartCell(""))
                        table.AddCell(GetStandartCell(""))
                    Else
                        If m.Macro.GroupMacro.First.Group.GroupFolder IsNot Nothing Then
                            table.AddCell(GetStandartCell(m.Macro.GroupMacro.First.Group.GroupFolder.Name))
                        Else
                            table.AddCell(GetStandartCell(""))
                        End If
                        table.AddCell(GetStandartCell(m.Macro.GroupMacro.First.Group.Name))
                    End If
                    table.AddCell(GetStandartCell(CType(m.Macro.Type, MacroTypeEnum)))
                    table.AddCell(GetStandartCell(m.Macro.Name))
                    table.AddCell(GetStandartCell("Exklusiv"))
                Next

                ' This is only reached when the general, group, and personal manager sources
                ' together yielded no row.
                If Not cont Then
                    table.AddCell(EmptyCell)
                    table.AddCell(GetStandartCell("Dem Benutzer sind keine Rechte an Managern zugewiesen.", 5))
                End If

                table.AddCell(EmptyRowCell)
            Next

            doc.Add(table)
            doc.Close()
            Process.Start(fname)
        End Sub

        ''' <summary>
        ''' Writes a spacer and then the six-cell column header for data-group rows. The cells
        ''' produced by both report methods follow this column order.
        ''' </summary>
        Private Sub AddDatagroupsContentHeader(ByRef pdfPTable As PdfPTable)
            pdfPTable.AddCell(EmptyRowCell)
            pdfPTable.AddCell(EmptyCell)
            pdfPTable.AddCell(GetSHader2Cell("Ordner"))
            pdfPTable.AddCell(GetSHader2Cell("Gruppe"))
            pdfPTable.AddCell(GetSHader2Cell("Recht"))
            pdfPTable.AddCell(GetSHader2Cell("Anwendung"))
            pdfPTable.AddCell(GetSHader2Cell("Konfiguration"))
        End Sub

        ''' <summary>
        ''' This has the same shape as the data-group header, but with the columns of a manager row,
        ''' whose last column holds the label "Allgemein", "Exklusiv", or a user group name.
        ''' </summary>
        Private Sub AddManagerContentHeader(ByRef pdfPTable As PdfPTable)
            pdfPTable.AddCell(EmptyRowCell)
            pdfPTable.AddCell(EmptyCell)
            pdfPTable.AddCell(GetSHader2Cell("Ordner"))
            pdfPTable.AddCell(GetSHader2Cell("Gruppe"))
            pdfPTable.AddCell(GetSHader2Cell("Typ"))
            pdfPTable.AddCell(GetSHader2Cell("Name"))
            pdfPTable.AddCell(GetSHader2Cell("Recht"))
        End Sub

        ''' <summary>
        ''' Looks for a per-user override of a group's application and configuration. On a match it
        ''' appends exactly two cells, in italics or the standard font, and sets
        ''' foundOverrideSettings. Any exception, such as invalid XML, a child node that is not an
        ''' element, or a UserID that is not a Guid, is caught, and foundOverrideSettings keeps the
        ''' value it had.
        ''' </summary>
        Private Sub TryToAddOverrideSettings(ByRef listOfGroupMetaData As List(Of GroupMetaData), ByVal userId As Guid, ByRef pdfTable As PdfPTable, ByRef foundOverrideSettings As Boolean, ByVal italic As Boolean)
            Try

                For Each metaData As GroupMetaData In listOfGroupMetaData

                    ' Only the first metadata entry with this key is examined, because the Exit
                    ' For after the block ends the scan whether or not the user matched.
                    If metaData.Key = "OverridesGroupSetting" Then
                        Dim grpSettingOverrides As XElement = XElement.Parse(metaData.Value)

                        If grpSettingOverrides IsNot Nothing AndAlso grpSettingOverrides.HasElements Then

                            ' Each child node is treated as an element with UserID, Application,
                            ' and Configuration attributes. The first entry whose UserID equals
                            ' userId wins.
                            For Each setting As XElement In grpSettingOverrides.Nodes()
                                Dim userGuid As Guid = New Guid(GetAttribute(setting, "UserID"))

                                If userGuid = userId Then
                                    If italic Then
                                        pdfTable.AddCell(GetItalicCell(GetAttribute(setting, "Application")))
                                        pdfTable.AddCell(GetItalicCell(GetAttribute(setting, "Configuration")))
                                    Else
                                        pdfTable.AddCell(GetStandartCell(GetAttribute(setting, "Application")))
                                        pdfTable.AddCell(GetStandartCell(GetAttribute(setting, "Configuration")))
                                    End If
                                    foundOverrideSettings = True
                                    Exit For
                                End If
                            Next

                        End If

                        Exit For
                    End If
                Next

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Maps the stored status number: 1 gives ExplizitAllow, 2 gives ExplizitForbid, and every
        ''' other value, including 0 and negative numbers, gives Inherited.
        ''' </summary>
        Private Function GetGroupStatus(grpStatus As Integer) As GroupUserState
            Select Case grpStatus
                Case 1
                    Return GroupUserState.ExplizitAllow
                Case 2
                    Return GroupUserState.ExplizitForbid
                Case Else
                    Return GroupUserState.Inherited
            End Select
        End Function

        ''' <summary>
        ''' Lädt alle Daten für die Userrights
        ''' </summary>
        ''' <param name="openUsers">Offene Benutzer</param>
        Private Function GetFullyLoadedUserRights(openUsers As List(Of Guid)) As IEnumerable(Of UserRights)

            Dim users As New List(Of User)

            Using blMan As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL

                ' An empty list loads all users. Otherwise each ID is fetched with its own GetUser
                ' call, in the order given.
                If openUsers.Count = 0 Then
                    users.AddRange(blMan.GetUser())
                Else
                    users.AddRange(openUsers.Select(Function(usr) blMan.GetUser(usr)))
                End If

                ' All navigation data the report reads is loaded here, while blMan is still alive
                ' inside the Using block. This covers direct groups, user groups with their data
                ' groups and managers, collections, and personal managers.
                For Each usr As User In users
                    usr.UserAppData.LazyLoad()
                    For Each app As UserAppData In usr.UserAppData
                        app.CynoDorApplicationReference.LazyLoad()
                    Next

                    usr.GroupUser.LazyLoad()
                    For Each g As GroupUser In usr.GroupUser
                        g.GroupReference.LazyLoad()
                        g.Group.GroupFolderReference.LazyLoad()
                        If g.Group.GroupFolder IsNot Nothing Then
                            ' The folder's parent reference is loaded only for directly assigned
                            ' groups, and only when the group has a folder.
                            g.Group.GroupFolder.ParentReference.LazyLoad()
                        End If
                        g.Group.GroupMetaData.LazyLoad()
                    Next

                    usr.UserUserGroup.LazyLoad()
                    For Each ug As UserUserGroup In usr.UserUserGroup
                        ug.UserGroupReference.LazyLoad()
                        ug.UserGroup.GroupUserGroup.LazyLoad()
                        For Each g As GroupUserGroup In ug.UserGroup.GroupUserGroup
                            g.GroupReference.LazyLoad()
                            g.Group.GroupFolderReference.LazyLoad()
                            g.Group.GroupMetaData.LazyLoad()
                        Next
                    Next

                    usr.GroupCollection.LazyLoad()
                    For Each coll As GroupCollection In usr.GroupCollection
                        coll.GroupCollectionGroup.LazyLoad()
                        For Each gr As GroupCollectionGroup In coll.GroupCollectionGroup
                            gr.GroupReference.LazyLoad()
                            gr.Group.GroupFolderReference.LazyLoad()
                        Next
                    Next

                    usr.MacroUser.LazyLoad()
                    For Each macr As MacroUser In usr.MacroUser
                        macr.MacroReference.LazyLoad()
                        macr.Macro.GroupMacro.LazyLoad()
                        For Each g As GroupMacro In macr.Macro.GroupMacro.ToList
                            g.GroupReference.LazyLoad()
                            g.Group.GroupFolderReference.LazyLoad()
                        Next
                    Next

                    For Each ug As UserUserGroup In usr.UserUserGroup
                        ug.UserGroup.MacroUserGroup.LazyLoad()
                        For Each macr As MacroUserGroup In ug.UserGroup.MacroUserGroup
                            macr.MacroReference.LazyLoad()
                            macr.Macro.GroupMacro.LazyLoad()
                            For Each g As GroupMacro In macr.Macro.GroupMacro.ToList
                                g.GroupReference.LazyLoad()
                                g.Group.GroupFolderReference.LazyLoad()
                            Next
                        Next
                    Next

                    For Each ug As UserUserGroup In usr.UserUserGroup
                        ug.UserGroup.InternetCityProjektUserGroup.LazyLoad()
                    Next
                Next

                'Anfangen Manager zu laden
                Dim macrosToProcess As New List(Of Macro)

                ' The loop collects every macro assigned to neither a user nor a user group. For
                ' these, the groups and folders the report shows are loaded too. The single list
                ' is passed to every UserRights instance.
                For Each macr As Macro In blMan.GetMacros()
                    macr.MacroUserGroup.LazyLoad()
                    macr.MacroUser.LazyLoad()
                    If macr.MacroUserGroup.Count = 0 AndAlso macr.MacroUser.Count = 0 Then
                        macr.GroupMacro.LazyLoad()
                        'Alle zum Manager gehörende Gruppen müssen geladen werden
                        For Each g As GroupMacro In macr.GroupMacro.ToList
                            g.GroupReference.LazyLoad()
                            g.Group.GroupFolderReference.LazyLoad()
                        Next
                        macrosToProcess.Add(macr)
                    End If
                Next

                ' ToList builds every UserRights object before the Using block disposes blMan.
                Return users.Select(Function(usr) New UserRights(usr, macrosToProcess)).ToList

            End Using

        End Function

    End Class
#End Region

End Namespace
