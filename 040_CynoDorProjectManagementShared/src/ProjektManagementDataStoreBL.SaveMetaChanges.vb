' Copies edited group, table and group-folder metadata onto the matching stored row in the
' DataStore context and persists it. Each method looks the row up by the ID of the passed object.
' It writes Key and Value, and in the longer overloads also Category and Description, onto that
' row, then normally calls SaveChanges. A Nothing argument, or an ID with no stored row, leaves
' the store untouched. Most overloads also ignore objects whose EntityState is Unchanged; the
' five-argument ones write regardless.
Imports System.Data.Common
Imports CynoDor.Project.ManagementData
Imports System.Data.Entity

Partial Public Class ProjektManagementDataStoreBL
    Implements IDisposable

    ''' <summary>
    ''' Writes only Key and Value from meta onto the stored row; Category and Description keep their
    ''' stored values.
    ''' </summary>
    Public Sub SaveGroupMetaChanges(meta As GroupMetaData)
        If Not (meta Is Nothing) Then
            If meta.EntityState <> EntityState.Unchanged Then
                ' The query is lazy, so Count and each First call below run it again against the
                ' context. Because the context returns the entity it already tracks for that ID,
                ' every assignment lands on the same object before SaveChanges.
                Dim groupMetaDatas As IQueryable(Of GroupMetaData) = Me.DataStore.GroupMetaData.Where(Function(m) m.GroupMetaDataID = meta.GroupMetaDataID).Select(Function(m) m)
                ' If no row has this ID, nothing is written and no exception is raised.
                If groupMetaDatas.Count > 0 Then
                    groupMetaDatas.First.Key = meta.Key
                    groupMetaDatas.First.Value = meta.Value
                    Me.SaveChanges()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The stored Value comes from defaultvalue rather than meta.Value. Category is overwritten
    ''' even when categoryValue is Nothing.
    ''' </summary>
    Public Sub SaveGroupMetaChanges(meta As GroupMetaData, defaultvalue As String, categoryValue As String)
        If Not (meta Is Nothing) Then
            If meta.EntityState <> EntityState.Unchanged Then
                Dim groupMetaDatas As IQueryable(Of GroupMetaData) = Me.DataStore.GroupMetaData.Where(Function(m) m.GroupMetaDataID = meta.GroupMetaDataID).Select(Function(m) m)
                If groupMetaDatas.Count > 0 Then
                    groupMetaDatas.First.Key = meta.Key
                    groupMetaDatas.First.Value = defaultvalue
                    groupMetaDatas.First.Category = categoryValue
                    Me.SaveChanges()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the shorter overloads, this one has no EntityState check, so it also writes when meta
    ''' is Unchanged.
    ''' </summary>
    Public Sub SaveGroupMetaChanges(meta As GroupMetaData, metakeyname As String, defaultvalue As String, categoryValue As String, description As String)
        If Not (meta Is Nothing) Then
            Dim groupMetaDatas As IQueryable(Of GroupMetaData) = Me.DataStore.GroupMetaData.Where(Function(m) m.GroupMetaDataID = meta.GroupMetaDataID).Select(Function(m) m)
            Dim keyname As String
            ' A Nothing key name keeps the key of the passed object. For example, with meta.Key =
            ' "Color" and metakeyname = Nothing, the stored Key becomes "Color"; any non-Nothing
            ' name, including an empty string, replaces it.
            If metakeyname Is Nothing Then
                keyname = meta.Key
            Else
                keyname = metakeyname
            End If
            If groupMetaDatas.Count > 0 Then
                groupMetaDatas.First.Key = keyname
                groupMetaDatas.First.Value = defaultvalue
                groupMetaDatas.First.Category = categoryValue
                ' Description is always overwritten, so passing Nothing clears whatever text was
                ' stored.
                groupMetaDatas.First.Description = description
                Me.SaveChanges()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The save flag lets callers stage several table rows and commit them later in a single
    ''' SaveChanges.
    ''' </summary>
    Public Sub SaveTableMetaChanges(meta As TableMetaData, save As Boolean)
        If Not (meta Is Nothing) Then
            If meta.EntityState <> EntityState.Unchanged Then
                Dim tabmeta As IQueryable(Of TableMetaData) = Me.DataStore.TableMetaData.Where(Function(m) m.TableMetaDataID = meta.TableMetaDataID).Select(Function(m) m)
                If tabmeta.Count > 0 Then
                    tabmeta.First.Key = meta.Key
                    tabmeta.First.Value = meta.Value
                    ' With save False, the edits stay pending in the context until some later
                    ' SaveChanges on the same instance.
                    If save = True Then
                        Me.SaveChanges()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the group overload: Value is taken from defaultvalue and Category is
    ''' replaced, while Description is left as stored.
    ''' </summary>
    Public Sub SaveTableMetaChanges(meta As TableMetaData, defaultvalue As String, categoryValue As String)
        If Not (meta Is Nothing) Then
            If meta.EntityState <> EntityState.Unchanged Then
                Dim tabmeta As IQueryable(Of TableMetaData) = Me.DataStore.TableMetaData.Where(Function(m) m.TableMetaDataID = meta.TableMetaDataID).Select(Function(m) m)
                If tabmeta.Count > 0 Then
                    tabmeta.First.Key = meta.Key
                    tabmeta.First.Value = defaultvalue
                    tabmeta.First.Category = categoryValue
                    Me.SaveChanges()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes even Unchanged objects, and it falls back to meta.Key only when metakeyname is
    ''' Nothing.
    ''' </summary>
    Public Sub SaveTableMetaChanges(meta As TableMetaData, metakeyname As String, metavalue As String, categoryValue As String, description As String)
        If Not (meta Is Nothing) Then
            Dim tabmeta As IQueryable(Of TableMetaData) = Me.DataStore.TableMetaData.Where(Function(m) m.TableMetaDataID = meta.TableMetaDataID).Select(Function(m) m)
            Dim keyname As String
            If metakeyname Is Nothing Then
                keyname = meta.Key
            Else
                keyname = metakeyname
            End If
            If tabmeta.Count > 0 Then
                tabmeta.First.Key = keyname
                tabmeta.First.Value = metavalue
                tabmeta.First.Category = categoryValue
                tabmeta.First.Description = description
                Me.SaveChanges()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Group-folder counterpart of the two-field group save; it writes only Key and Value, and only
    ''' for objects whose state is not Unchanged.
    ''' </summary>
    Public Sub SaveGroupFolderMetaChanges(meta As GroupFolderMetaData)
        If Not (meta Is Nothing) Then
            If meta.EntityState <> EntityState.Unchanged Then
                Dim groupFolderMetaDatas As IQueryable(Of GroupFolderMetaData) = Me.DataStore.GroupFolderMetaData.Where(Function(m) m.GroupFolderMetaDataID = meta.GroupFolderMetaDataID).Select(Function(m) m)
                If groupFolderMetaDatas.Count > 0 Then
                    groupFolderMetaDatas.First.Key = meta.Key
                    groupFolderMetaDatas.First.Value = meta.Value
                    Me.SaveChanges()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Value comes from defaultvalue and Category from categoryValue, while the key is always taken
    ''' from meta.
    ''' </summary>
    Public Sub SaveGroupFolderMetaChanges(meta As GroupFolderMetaData, defaultvalue As String, categoryValue As String)
        If Not (meta Is Nothing) Then
            If meta.EntityState <> EntityState.Unchanged Then
                Dim groupFolderMetaDatas As IQueryable(Of GroupFolderMetaData) = Me.DataStore.GroupFolderMetaData.Where(Function(m) m.GroupFolderMetaDataID = meta.GroupFolderMetaDataID).Select(Function(m) m)
                If groupFolderMetaDatas.Count > 0 Then
                    groupFolderMetaDatas.First.Key = meta.Key
                    groupFolderMetaDatas.First.Value = defaultvalue
                    groupFolderMetaDatas.First.Category = categoryValue
                    Me.SaveChanges()
                End If
            End If
        End If
    End Sub
End Class
