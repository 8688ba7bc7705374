' Loads, checks, deletes and saves table relations through the DataStore inherited from BaseBL.
' Reads come in two styles: eager Include chains for all relations or a single group, or a stored
' procedure given an XML list of group IDs followed by explicit loads per relation. Deletion
' removes dependent macros and relation links before the relation itself, then saves once. Saving
' copies values from the caller's relation onto an entity tracked by this DataStore and hands that
' entity back through the ByRef argument.
Imports System.Data.Entity
Imports CynoDor.Project.ManagementData

Public Class TableRelationBL
  Inherits BaseBL

#Region "constructor"

  Public Sub New(pm As CynoDor_ProjektManagementDataStore)
    MyBase.New(pm)
  End Sub

#End Region

  Public Shared Function CreateTableRelation() As TableRelation
    Return TableRelation.CreateTableRelation(Guid.NewGuid, "")
  End Function

  Public Function GetTableRelations() As List(Of TableRelation)
    ' Sorting first on the Boolean t.Sort.Equals(Nothing) puts rows where it is False ahead of
    ' those where it is True; ties then fall to Sort and then to the source table's AliasInternal.
    Dim result = From t In DataStore.TableRelation.Include(Function(t) t.SourceTable.FilePath).Include(Function(t) t.SourceTable.Group).Include(Function(t) t.SourceTable.Group.GroupFolder).Include(Function(t) t.DestinationTable.FilePath).Include(Function(t) t.DestinationTable.Group).Include(Function(t) t.DestinationTable.Group.GroupFolder).Include(Function(t) t.Macro)
                Order By t.Sort.Equals(Nothing), t.Sort, t.SourceTable.AliasInternal

    Return result.ToList
  End Function

  Public Function GetTableRelations(ByVal [group] As Group) As List(Of TableRelation)
    ' A relation matches when either its source or its destination table is in the group, so a
    ' relation between two groups is returned for both. Unlike the parameterless overload, this
    ' also loads column info for both tables and metadata for the source table.
    Dim result = From t In DataStore.TableRelation.Include(Function(t) t.SourceTable.FilePath).Include(Function(t) t.SourceTable.TableMetaData).Include(Function(t) t.SourceTable.ColumnInfo).Include(Function(t) t.SourceTable.Group).Include(Function(t) t.SourceTable.Group.GroupFolder).Include(Function(t) t.DestinationTable.FilePath).Include(Function(t) t.DestinationTable.ColumnInfo).Include(Function(t) t.DestinationTable.Group).Include(Function(t) t.DestinationTable.Group.GroupFolder).Include(Function(t) t.Macro).Where(Function(t) (t.SourceTable.Group.GroupID = [group].GroupID) OrElse (t.DestinationTable.Group.GroupID = [group].GroupID)) Order By t.Sort.Equals(Nothing), t.Sort, t.SourceTable.AliasInternal

    Return result.ToList
  End Function

  ''' <summary>
  ''' Returns all Relations of a given list of Groups
  ''' </summary>
  Public Function GetTableRelations(grouplist As List(Of Group)) As List(Of TableRelation)

    ' Each group becomes one Group element, so two groups give a Groups root holding two Group
    ' elements, each with a single GroupID. An empty list gives an empty Groups element.
    Dim xgroups = (From grp In grouplist
                   Select <Group>
                              <GroupID><%= grp.GroupID %></GroupID>
                            </Group>)

    Dim xdoc = <Groups><%= xgroups %></Groups>

    Dim result = DataStore.GetTableRelationsOfGroups(xdoc.ToString).ToList

    ' The procedure's entities arrive without their related objects, so each one is loaded here. A
    ' table reference must load before that table's own members are touched, which is why
    ' SourceTableReference precedes the FilePath, ColumnInfo, metadata and group loads.
    For Each rel In result

      rel.Macro.LazyLoad()

      rel.SourceTableReference.LazyLoad()
      rel.SourceTable.FilePathReference.LazyLoad()
      rel.SourceTable.ColumnInfo.LazyLoad()
      rel.SourceTable.TableMetaData.LazyLoad()
      rel.SourceTable.GroupReference.LazyLoad()

      rel.DestinationTableReference.LazyLoad()
      rel.DestinationTable.FilePathReference.LazyLoad()
      rel.DestinationTable.ColumnInfo.LazyLoad()
      rel.DestinationTable.GroupReference.LazyLoad()
    Next

    Return result
  End Function


  Public Function GetTableRelation(ByVal tablerelationid As Guid, ByVal options As TableRelationLoadingOptions) As TableRelation

    Dim result As TableRelation = Nothing

    ' Count followed by First runs the query twice. When the ID has no match, Nothing is returned.
    Dim rel = From t In DataStore.TableRelation Where t.TableRelationID = tablerelationid

    If rel.Count > 0 Then
      result = rel.First

      If options = TableRelationLoadingOptions.WithMacro Then
        ' A failure while loading the macro is written to the protocol, and the relation is still
        ' returned without its macro.
        Try
          result.Macro.LazyLoad()
        Catch ex As Exception
          ApplicationInfo.GetInfo.Protocol.Write(ex)
        End Try
      End If

    End If

    Return result
  End Function

  ''' <summary>
  ''' Returns whether another relation from source table to destination table exists
  ''' </summary>
  Public Function ExistsTableRelation(ByVal tablerelationId As Guid, ByVal sourceTableId As Guid, ByVal destTableId As Guid) As Boolean

    ' The relation's own ID is excluded, so an edited relation does not count as a duplicate of
    ' itself.
    Dim result As Integer = (From tr In DataStore.TableRelation Where tr.SourceTable.TableID = sourceTableId AndAlso tr.DestinationTable.TableID = destTableId AndAlso tr.TableRelationID <> tablerelationId).Count

    Return result > 0

  End Function

  Public Function DeleteTableRelation(tr As TableRelation) As Boolean

    ' A null relation counts as already deleted and reports success.
    If tr.IsNull Then Return True

    ' Only macros of this relation whose Type is 7 are removed. Relation links are matched whether
    ' the relation is their child or their parent. All of these deletes and the relation's own
    ' delete are committed by the single SaveChanges below.
    Dim macros = From m In DataStore.Macro
              Where m.TableRelation.TableRelationID = tr.TableRelationID And (m.Type.HasValue AndAlso m.Type.Value = 7)

    For Each mac In macros
      DataStore.Macro.DeleteObject(mac)
    Next

    Dim rels = From trl In DataStore.TableRelationLink Where trl.TableRelationChild.TableRelationID = tr.TableRelationID Or trl.TableRelationParent.TableRelationID = tr.TableRelationID

    For Each trl In rels
      DataStore.TableRelationLink.DeleteObject(trl)
    Next

    DataStore.TableRelation.DeleteObject(tr)

    DataStore.SaveChanges()

    Return True

  End Function

  ''' <summary>
  ''' Stores Changes
  ''' </summary>
  ''' <param name="relation">TableRelation to store, or created in this method if detached or newly added</param>
  ''' <param name="sourceTable">Source table</param>
  ''' <param name="destinationTable">Destination table</param>
  ''' <returns>True on success, false on failure</returns>
  Public Function SaveTableRelationChanges(ByRef relation As TableRelation, sourceTable As Table, destinationTable As Table) As Boolean

    ' An unchanged relation returns False without calling SaveChanges.
    If relation.EntityState = EntityState.Unchanged Then Return False

    Dim tr As TableRelation

    Select Case relation.EntityState
      Case EntityState.Modified
        Dim relationId = relation.TableRelationID
        ' A modified relation is re-read by its ID so that the values are written onto the tracked
        ' entity. The result can be Nothing if no row has that ID.
        tr = (From t In DataStore.TableRelation Where t.TableRelationID = relationId Select t).FirstOrDefault
      Case EntityState.Detached, EntityState.Added
        ' A detached or added relation is rebuilt with the same ID, and every value is then copied
        ' onto it.
        tr = TableRelation.CreateTableRelation(relation.TableRelationID, "")
      Case Else
        tr = Nothing
    End Select

    If tr.IsNotNull Then

      ' The tables are fetched through the same DataStore so that the navigation properties point
      ' at entities this context tracks.
      Dim pss = New ProjektManagementDataStoreBL(Me.DataStore)

      tr.DestinationTable.SetIfNotEqual(pss.GetTable(destinationTable.TableID))
      tr.DestinationColumn.SetIfNotEqual(relation.DestinationColumn)
      tr.CynoDorLinkID.SetIfNotEqual(relation.CynoDorLinkID)
      tr.MultiJoin.SetIfNotEqual(relation.MultiJoin)
      tr.NoDeleteCascade.SetIfNotEqual(relation.NoDeleteCascade)
      tr.RelationType.SetIfNotEqual(relation.RelationType)
      tr.Sort.SetIfNotEqual(relation.Sort)
      tr.SourceColumn.SetIfNotEqual(relation.SourceColumn)
      tr.SourceTable.SetIfNotEqual(pss.GetTable(sourceTable.TableID))
      tr.Type.SetIfNotEqual(relation.Type)

      ' The caller's variable now refers to the tracked entity instead of the object it passed in.
      relation = tr

    End If

    Dim result As Integer = Me.SaveChanges

    ' Returns True only when Me.SaveChanges reports a count above zero.
    Return result > 0

  End Function

End Class
