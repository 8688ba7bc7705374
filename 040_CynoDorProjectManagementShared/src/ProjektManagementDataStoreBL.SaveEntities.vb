' Copies edits from incoming Group, Table, User and FilePath entities onto the matching rows that
' DataStore tracks, finding each row by its ID, and then commits them through SaveChanges.
' SaveGroupChanges is the entry point. When saveReferences is set, it walks the group's navigation
' properties that are already loaded and hands each one to the matching per-entity method. Each
' method first checks EntityState and copies fields only when the entity is not Unchanged. The
' user and file-path methods commit straight away, while the table methods can defer their commit
' through a flag.
Imports CynoDor.Project.ManagementData
Imports System.Xml.Serialization
Imports CynoDor.SharedUI
Imports Microsoft.Win32
Imports CynoDor.UpdateBase.Lib
Imports System.Data.Entity

Partial Public Class ProjektManagementDataStoreBL

    Implements IDisposable


#Region "InsertsU"

#Region "GroupU"
    ''' <summary>
    ''' Diese Methode speichert die mitgegebene Gruppe des Projektmanagements in die ProjektmanagementData 
    ''' </summary>
    ''' <param name="group">Enthält die zu peichernde Gruppe</param>
    ''' <remarks>Durch den ObjectContext können alle Objekte direkt verändert werden. SaveChanges() übernimmt die Änderungen in der Datenbank </remarks>
    Public Sub SaveGroupChanges(ByVal group As Group, ByVal saveReferences As Boolean)
        ' The whole body sits under this check, so an Unchanged group also skips its references,
        ' even when saveReferences is True.
        If Not group.EntityState = EntityState.Unchanged Then
            Dim FindGroup As IQueryable(Of Group) = DataStore.Group.Where(Function(g) g.GroupID = group.GroupID)
            ' The group is updated only when exactly one row has the ID; with zero rows nothing is
            ' written. Count and First each run the query against DataStore.
            If FindGroup.Count = 1 Then
                Dim CGroup As Group = FindGroup.First
                ' A property is assigned only when its value differs, so equal values leave the
                ' tracked property untouched.
                If CGroup.Alias <> group.Alias Then CGroup.Alias = group.Alias
                If CGroup.ApplicationFileName <> group.ApplicationFileName Then CGroup.ApplicationFileName = group.ApplicationFileName
                If CGroup.ConfigFileName <> group.ConfigFileName Then CGroup.ConfigFileName = group.ConfigFileName
                If CGroup.Name <> group.Name Then CGroup.Name = group.Name

                If saveReferences Then
                    ' Each IsLoaded check means only navigation data that is already in memory
                    ' gets saved; unloaded relations are never fetched here.
                    If group.FilePathReference.IsLoaded Then
                        SaveFilePathChanges(group.FilePath)
                    End If
                    If group.GroupMetaData.IsLoaded Then
                        For Each GroupMeta As GroupMetaData In group.GroupMetaData
                            SaveGroupMetaChanges(GroupMeta)
                        Next
                    End If
                    If group.GroupMacro.IsLoaded Then
                        ' The GroupMacro link rows are projected to their Macro entities, and that
                        ' sequence is passed on.
                        SaveMacroChanges(group.GroupMacro.Select(Function(gm) gm.Macro))
                    End If
                    If group.GroupUser.IsLoaded Then
                        For Each Item As GroupUser In group.GroupUser
                            ' Each linked user is saved on its own, and SaveUserChanges commits
                            ' once per user.
                            SaveUserChanges(Item.User)
                        Next

                    End If

                    If group.Table.IsLoaded Then
                        SaveTableChanges(group.Table)
                    End If

                    If group.GroupUser.IsLoaded Then

                    End If
                    If group.GroupUserGroup.IsLoaded Then

                    End If
                End If
                ' This commit runs after the reference methods, so the group's copied fields are
                ' committed together with any changes still pending.
                SaveChanges()
            ElseIf FindGroup.Count > 1 Then

            End If
        End If
    End Sub
    ''' <summary>
    ''' Passes False for each table so none of them commits alone, then commits once at the end,
    ''' even when no table changed.
    ''' </summary>
    Private Sub SaveTableChanges(ByVal tables As IEnumerable(Of Table))
        For Each tbl In tables
            SaveTableChanges(tbl, False)
        Next
        SaveChanges()
    End Sub

    Public Sub SaveTableChanges(ByVal table As Table, ByVal save As Boolean)
        ' Saved starts True, so an Unchanged table with no qualifying metadata causes no commit.
        Dim Saved As Boolean = True
        If Not table.EntityState = EntityState.Unchanged Then
            Saved = False
            ' If no row matches, CTable is Nothing and the field copy is skipped, but the metadata
            ' loop below still runs.
            Dim CTable As Table = DataStore.Table.FirstOrDefault(Function(t) t.TableID = table.TableID)
            If CTable.IsNotNull Then
                CTable.AliasInternal.SetIfNotEqual(table.AliasInternal)
                CTable.FileName.SetIfNotEqual(table.FileName)
                ' The related FilePath is looked up again in DataStore by its ID instead of
                ' reusing the incoming object; Nothing is used when the incoming table has none.
                CTable.FilePath.SetIfNotEqual(If(table.FilePath.IsNotNull, DataStore.FilePath.FirstOrDefault(Function(f) f.FilePathID = table.FilePath.FilePathID), Nothing))
                CTable.DatabasePath.SetIfNotEqual(If(table.DatabasePath.IsNotNull, DataStore.DatabasePath.FirstOrDefault(Function(d) d.DatabasePathID = table.DatabasePath.DatabasePathID), Nothing))
                CTable.NameInternal.SetIfNotEqual(table.NameInternal)
                CTable.Order.SetIfNotEqual(table.Order)
                CTable.ReadOnly.SetIfNotEqual(table.ReadOnly)
                CTable.Hide.SetIfNotEqual(table.Hide)
                CTable.Style.SetIfNotEqual(table.Style)
                CTable.Thematic.SetIfNotEqual(table.Thematic)
            End If
        End If

        ' Metadata in the Added state is skipped. Every other row, including Unchanged ones,
        ' clears Saved. For example, an Unchanged table with one Unchanged metadata row still
        ' commits when save is True.
        For Each metadata In table.TableMetaData.
                           Where(Function(tmd) Not tmd.EntityState = EntityState.Added)
            Saved = False
            SaveTableMetaChanges(metadata, False)
        Next

        ' A commit happens only if the caller asked for one and some part of the table was
        ' processed.
        If save AndAlso Not Saved Then SaveChanges()
    End Sub

    Private Sub SaveUserChanges(ByVal usr As User)
        If Not usr.EntityState = EntityState.Unchanged Then
            Dim FindUser As IQueryable(Of User) = DataStore.User.Where(Function(u) u.UserID = usr.UserID).
                Select(Function(u) u)

            ' Every listed field below is assigned without comparison. Each First call runs the
            ' query again, and the context's identity map returns the same tracked user each time.
            If FindUser.Count = 1 Then
                FindUser.First.AddressColumn1 = usr.AddressColumn1
                FindUser.First.AddressColumn2 = usr.AddressColumn2
                FindUser.First.AddressColumn3 = usr.AddressColumn3
                FindUser.First.AddressColumn4 = usr.AddressColumn4
                FindUser.First.AddressColumn5 = usr.AddressColumn5
                FindUser.First.AddressColumn6 = usr.AddressColumn6
                FindUser.First.AddressColumn7 = usr.AddressColumn7
                FindUser.First.AddressColumn8 = usr.AddressColumn8
                FindUser.First.AddressColumn9 = usr.AddressColumn9
                FindUser.First.AddressColumn10 = usr.AddressColumn10
                FindUser.First.AddressColumn11 = usr.AddressColumn11
                FindUser.First.AddressColumn12 = usr.AddressColumn12
                FindUser.First.AddressColumn13 = usr.AddressColumn13
                FindUser.First.AddressColumn14 = usr.AddressColumn14
                FindUser.First.AddressColumn15 = usr.AddressColumn15
                FindUser.First.AddressColumn16 = usr.AddressColumn16
                FindUser.First.AddressColumn17 = usr.AddressColumn17
                FindUser.First.AddressColumn18 = usr.AddressColumn18
                FindUser.First.AddressColumn19 = usr.AddressColumn19
                FindUser.First.AddressColumn20 = usr.AddressColumn20
                FindUser.First.Admin = usr.Admin
                FindUser.First.City = usr.City
                FindUser.First.Description = usr.Description
                FindUser.First.Name = usr.Name
                FindUser.First.Password = usr.Password
                ' Commits per user, so saving a group with several users causes several commits.
                SaveChanges()
            ElseIf FindUser.Count > 1 Then

            End If
        End If
    End Sub

    Private Sub SaveFilePathChanges(ByVal filepath As FilePath)
        If Not filepath.EntityState = EntityState.Unchanged Then
            Dim FindFilePaths As IQueryable(Of FilePath) = DataStore.FilePath.Where(Function(f) f.FilePathID = filepath.FilePathID).
                Select(Function(f) f)

            ' All six path fields are overwritten from the incoming object, and the change is
            ' committed at once.
            If FindFilePaths.Count = 1 Then
                FindFilePaths.First.Description = filepath.Description
                FindFilePaths.First.CynoDorPathID = filepath.CynoDorPathID
                FindFilePaths.First.LocalPath = filepath.LocalPath
                FindFilePaths.First.Name = filepath.Name
                FindFilePaths.First.NetworkPath = filepath.NetworkPath
                FindFilePaths.First.WebPath = filepath.WebPath
                SaveChanges()
            ElseIf FindFilePaths.Count > 1 Then

            End If
        End If
    End Sub


#End Region
#End Region

End Class
