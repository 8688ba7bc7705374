' Reads and changes Macro entities through DataStore, the context this partial class shares with
' its other parts. Update methods first reload the stored macro by ID, then copy one changed field
' or attach a group or table relation, and finally persist through SaveChanges. If the ID matches
' no stored macro, nothing is written. The list queries send the groups, turned into an XML string
' by GetGroupsXml, to DataStore query methods. They then walk the navigation properties with
' LazyLoad so that related groups, folders and table relations are already loaded when the list is
' returned.
Imports CynoDor.UpdateBase.Lib
Imports CynoDor.Project.ManagementData
Imports System.Data.Entity
Imports System.Xml.Serialization

Partial Public Class ProjektManagementDataStoreBL
#Region "Macros"

    ''' <summary>
    ''' Exact match on Name. The result is a deferred query, so it runs against the store each time
    ''' it is enumerated.
    ''' </summary>
    Public Function GetMacros(macroName As String) As IEnumerable(Of Macro)
        Return DataStore.Macro.Where(Function(gu) gu.Name = macroName)
    End Function

    ''' <summary>
    ''' Matches on Text instead of Name. Like the name lookup, the query only runs when it is
    ''' enumerated.
    ''' </summary>
    Public Function GetMacros(macrotext As String, checkmacro As Boolean) As IEnumerable(Of Macro)
        Return DataStore.Macro.Where(Function(gu) gu.Text = macrotext)
    End Function

    ''' <summary>
    ''' Update Makro einer Makrogruppe
    ''' </summary>
    ''' <param name="macro"></param>
    ''' <param name="group"></param>
    Public Sub UpdateMacroGroupMacro(macro As Macro, group As Group)
        ' Passes on only the group's GroupID, so group must not be Nothing.
        UpdateMacroGroupMacro(macro, group.GroupID)
    End Sub

    ''' <summary>
    ''' Update Makro einer Makrogruppe
    ''' </summary>
    ''' <param name="macro"></param>
    ''' <param name="groupid"></param>
    Public Sub UpdateMacroGroupMacro(macro As Macro, groupid As Guid)
        ' Only MacroID is taken from the passed macro. The link uses the macro reloaded from the
        ' store, and nothing happens when no stored macro has this ID.
        Dim loadedMacro = GetMacro(macro.MacroID)
        If loadedMacro.IsNotNull() Then
            Dim q = From gm In DataStore.GroupMacro _
                    Where gm.Macro.MacroID = macro.MacroID AndAlso gm.Group.GroupID = groupid
            Dim result = q.Select(Function(gm) gm)
            ' A link is created only when none exists yet for this macro and group pair, so
            ' repeated calls add no duplicates.
            If result.Count = 0 Then
                ' The new link is never added to a set explicitly. It reaches SaveChanges only
                ' through its Macro and Group assignments.
                Dim newGroupMacro = GroupMacro.CreateGroupMacro(Guid.NewGuid())
                newGroupMacro.Macro = loadedMacro
                newGroupMacro.Group = GetGroup(groupid)
                DataStore.SaveChanges()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makro updaten
    ''' </summary>
    ''' <param name="macro">Zu ändernder Makro</param>
    ''' <param name="changedPropertyName">Name des geänderten Feldes</param>
    ''' <returns>True, wenn Änderungen gespeichert wurden</returns>
    ''' <remarks></remarks>
    Public Function UpdateMacro(macro As Macro, changedPropertyName As String) As Boolean
        ' Copies just the field named by changedPropertyName onto the stored macro. The result is
        ' True only when Me.SaveChanges reports more than zero, so an unchanged value or an
        ' unknown name gives False.
        Dim loadedMacro As Macro = Me.GetMacro(macro.MacroID)
        If loadedMacro.IsNull Then Return False
        ' Case-insensitive, so "Text" and "text" select the same branch. A Nothing name throws at
        ' ToLower.
        Select Case changedPropertyName.ToLower
            Case "parentribboncontrol"
                ' Each field is assigned only when it differs, which leaves unchanged entities
                ' unmodified.
                If loadedMacro.ParentRibbonControl <> macro.ParentRibbonControl Then loadedMacro.ParentRibbonControl = macro.ParentRibbonControl
            Case "name"
                If loadedMacro.Name <> macro.Name Then loadedMacro.Name = macro.Name
            Case "text"
                If loadedMacro.Text <> macro.Text Then
                    ' Text is stored as given first. Only an existing rooted file path is
                    ' rewritten below.
                    loadedMacro.Text = macro.Text
                    'Relativen/Absoluten Pfad holen
                    Try
                        ' Empty text also clears the base FilePath.
                        If String.IsNullOrEmpty(macro.Text) Then
                            loadedMacro.FilePath = Nothing
                        ElseIf (Not macro.Text.StartsWithIC("<") AndAlso
                                    (IO.File.Exists(macro.Text) AndAlso IO.Path.IsPathRooted(macro.Text))) Then
                            ' A non-empty FilePathId on the incoming macro selects the base folder
                            ' explicitly. Guid.Empty lets GetRootFilePath derive the base from the
                            ' text. Text that starts with "<", is relative, or names no existing
                            ' file keeps its value, and FilePath is left as it was.
                            If macro.FilePathId = Guid.Empty Then
                                loadedMacro.FilePath = GetRootFilePath(macro.Text)
                            Else
                                loadedMacro.FilePath = GetFilePath(macro.FilePathId)
                            End If
                            ' The path is stored relative to the chosen base. Without a base, Text
                            ' becomes an empty string rather than staying absolute.
                            If loadedMacro.FilePath.IsNotNull Then
                                loadedMacro.Text = GetRelativePath(loadedMacro.FilePath, macro.Text)
                            Else
                                loadedMacro.Text = ""
                            End If
                        End If
                    Catch ex As Exception
                        ' The exception is rethrown unchanged. SaveChanges is never reached, so
                        ' nothing is persisted.
                        Throw
                    End Try
                End If
            Case "icon"
                If loadedMacro.Icon <> macro.Icon Then loadedMacro.Icon = macro.Icon
            Case "menu"
                If loadedMacro.Menu <> macro.Menu Then loadedMacro.Menu = macro.Menu
            Case "buttonpad"
                If loadedMacro.ButtonPad <> macro.ButtonPad Then loadedMacro.ButtonPad = macro.ButtonPad
            Case "sort"
                ' Sort is assigned without comparing first.
                loadedMacro.Sort = macro.Sort
        End Select
        Return Me.SaveChanges() > 0
    End Function

    ''' <summary>
    ''' Makro updaten um TableRelationId
    ''' </summary>
    ''' <param name="macroId">Zu ändernder Makro</param>
    ''' <param name="tableRelationId">Relationid</param>
    ''' <returns>True, wenn Änderungen gespeichert wurden</returns>
    ''' <remarks></remarks>
    Public Function UpdateMacro(macroId As Guid, tableRelationId As Guid) As Boolean
        ' A macroId that IsNull ends the call before any loading.
        If macroId.IsNull Then Return False

        Dim loadedMacro As Macro = Me.GetMacro(macroId)
        ' The relation is loaded through a TableRelationBL built on the same DataStore, so the
        ' macro and the relation come from one context.
        Dim loadedTableRelation As TableRelation = New TableRelationBL(DataStore).GetTableRelation(tableRelationId, TableRelationLoadingOptions.None)

        ' Checked only after the relation is loaded. A missing macro returns False without saving.
        If loadedMacro.IsNull Then Return False

        loadedMacro.TableRelation = loadedTableRelation

        Return Me.SaveChanges() > 0
    End Function

    ''' <summary>
    ''' Macros von Benutzer und seinen Gruppen abfragen (in XML)
    ''' </summary>
    ''' <param name="userid"></param>
    ''' <param name="groups"></param>
    ''' <returns></returns>
    Public Function GetUserMacros(userid As Guid, groups As List(Of Group)) As List(Of Macro)
        ' The null-conditional passes Nothing as the groups string when GetGroupsXml returns
        ' Nothing.
        Dim list = DataStore.GetUserMacros(userid, Me.GetGroupsXml(groups)?.ToString).ToList
        'Lazy Loading erzwingen
        For Each item In list
            ' Loads the group links, each link's Group, and that group's GroupFolder, so callers
            ' can read them from the returned list.
            item.GroupMacro.LazyLoad()
            For Each gm In item.GroupMacro
                gm.GroupReference.LazyLoad()
                gm.Group.GroupFolderReference.LazyLoad()
            Next
        Next
        Return list
    End Function

    ''' <summary>
    ''' Macros von Benutzer und seinen Gruppen abfragen (in XML)
    ''' </summary>
    ''' <param name="userid"></param>
    ''' <param name="groups"></param>
    ''' <returns></returns>
    Public Function GetUserMacrosWithTableRelations(userid As Guid, groups As List(Of Group)) As List(Of Macro)
        Dim list = DataStore.GetUserMacrosWithTableRelations(userid, Me.GetGroupsXml(groups).ToString).ToList
        'Lazy Loading erzwingen
        For Each macro In list
            ' The reference must be loaded before TableRelation can be tested for Nothing.
            macro.TableRelationReference.LazyLoad()
            If macro.TableRelation.IsNotNull Then
                macro.TableRelationReference.LazyLoad()
                ' For both source and destination tables, loads group, column info, file path and
                ' database path.
                macro.TableRelation.SourceTableReference.LazyLoad()
                macro.TableRelation.SourceTable.GroupReference.LazyLoad()
                macro.TableRelation.SourceTable.ColumnInfo.LazyLoad()
                macro.TableRelation.SourceTable.FilePathReference.LazyLoad()
                macro.TableRelation.SourceTable.DatabasePathReference.LazyLoad()
                macro.TableRelation.DestinationTableReference.LazyLoad()
                macro.TableRelation.DestinationTable.GroupReference.LazyLoad()
                macro.TableRelation.DestinationTable.ColumnInfo.LazyLoad()
                macro.TableRelation.DestinationTable.FilePathReference.LazyLoad()
                macro.TableRelation.DestinationTable.DatabasePathReference.LazyLoad()
            End If

            ' Group links and their folders are loaded the same way as in GetUserMacros.
            macro.GroupMacro.LazyLoad()
            For Each gm In macro.GroupMacro
                gm.GroupReference.LazyLoad()
                gm.Group.GroupFolderReference.LazyLoad()
            Next
        Next
        Return list
    End Function

    Public Function GetUserMacroWithTableRelations(macroId As Guid) As Macro
        ' Takes the first macro with this ID, or Nothing when none matches.
        Dim macro = (From m In DataStore.Macro Where m.MacroID = macroId).FirstOrDefault
        If macro.IsNull Then Return Nothing

        ' Unlike the list variants, this loads no DatabasePathReference for either table.
        macro.TableRelationReference.LazyLoad()
        If macro.TableRelation.IsNotNull Then
            macro.TableRelationReference.LazyLoad()
            macro.TableRelation.SourceTableReference.LazyLoad()
            macro.TableRelation.SourceTable.GroupReference.LazyLoad()
            macro.TableRelation.SourceTable.ColumnInfo.LazyLoad()
            macro.TableRelation.SourceTable.FilePathReference.LazyLoad()
            macro.TableRelation.DestinationTableReference.LazyLoad()
            macro.TableRelation.DestinationTable.GroupReference.LazyLoad()
            macro.TableRelation.DestinationTable.FilePathReference.LazyLoad()
            macro.TableRelation.DestinationTable.ColumnInfo.LazyLoad()
        End If

        Return macro
    End Function

    ''' <summary>
    ''' Makro einer Gruppe abfragen
    ''' </summary>
    ''' <param name="groupId"></param>
    ''' <param name="userId"></param>
    ''' <returns></returns>
    Public Function GetGroupMacro(groupId As Guid, userId As Guid) As IEnumerable(Of Macro)
        ' ToList runs the query at once instead of returning a deferred one.
        Return DataStore.GetGroupMacro(groupId, userId).ToList
    End Function

    Public Function GetGroupsMacros(groups As List(Of Group)) As List(Of Macro)
        ' Filters only by the given groups, without a user ID, and loads the same group and folder
        ' graph as GetUserMacros.
        Dim list = DataStore.GetGroupsMacros(Me.GetGroupsXml(groups).ToString).ToList
        'Lazy Loading erzwingen
        For Each item In list
            item.GroupMacro.LazyLoad()
            For Each gm In item.GroupMacro
                gm.GroupReference.LazyLoad()
                gm.Group.GroupFolderReference.LazyLoad()
            Next
        Next
        Return list
    End Function

    Public Function GetGroupsMacrosWithTableRelations(groups As List(Of Group)) As List(Of Macro)
        ' Loads the same table relation and group graph as GetUserMacrosWithTableRelations, but
        ' selects the macros by groups only.
        Dim list = DataStore.GetGroupsMacrosWithTableRelations(Me.GetGroupsXml(groups).ToString).ToList
        'Lazy Loading erzwingen
        For Each macro In list
            macro.TableRelationReference.LazyLoad()
            If macro.TableRelation.IsNotNull Then
                macro.TableRelationReference.LazyLoad()
                macro.TableRelation.SourceTableReference.LazyLoad()
                macro.TableRelation.SourceTable.GroupReference.LazyLoad()
                macro.TableRelation.SourceTable.ColumnInfo.LazyLoad()
                macro.TableRelation.SourceTable.FilePathReference.LazyLoad()
                macro.TableRelation.SourceTable.DatabasePathReference.LazyLoad()
                macro.TableRelation.DestinationTableReference.LazyLoad()
                macro.TableRelation.DestinationTable.GroupReference.LazyLoad()
                macro.TableRelation.DestinationTable.ColumnInfo.LazyLoad()
                macro.TableRelation.DestinationTable.FilePathReference.LazyLoad()
                macro.TableRelation.DestinationTable.DatabasePathReference.LazyLoad()
            End If

            macro.GroupMacro.LazyLoad()
            For Each gm In macro.GroupMacro
                gm.GroupReference.LazyLoad()
                gm.Group.GroupFolderReference.LazyLoad()
            Next
        Next

        Return list
    End Function

#End Region

End Class
