' Keeps a two-way mapping between temporary selection tables and the tables they were derived
' from, plus a list of tables marked as modified. Add and Remove keep both dictionaries in step:
' _tempTableNames maps each temp table to its base, and _baseTableNames maps a base back to one
' temp table. Name lookups in both dictionaries ignore case.
Namespace Gis
''' <summary>
''' Klasse zur Verwaltung von temporären Selektionstabellen
''' </summary>
Public Class SelectionManager
    ''' <summary>
    ''' Maps a temp name to its base name; the base may be empty for a temp table that has no
    ''' source.
    ''' </summary>
    Private ReadOnly _tempTableNames As Dictionary(Of String, String)
    ''' <summary>
    ''' Maps a base name to a single temp name; only the first temp table added for a base is
    ''' recorded here.
    ''' </summary>
    Private ReadOnly _baseTableNames As Dictionary(Of String, String)

    Private ReadOnly _tablesModified As List(Of String)

    Public Sub New()

        _tempTableNames = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        _baseTableNames = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)

        _tablesModified = New List(Of String)

    End Sub

    ''' <summary>
    ''' Re-adding a known temp table first drops its old entries, and any base still pointing to
    ''' this temp name is unlinked. Example: Add("Sel1","Roads") then Add("Sel2","Roads") leaves
    ''' GetTempTableName("Roads") = "Sel1", because the reverse entry is added only when the base
    ''' has none yet.
    ''' </summary>
    Public Sub Add(tempTableName As String, baseTableName As String)

        If tempTableName = baseTableName Then Return
        If tempTableName.IsEmpty Then Return

        If _tempTableNames.ContainsKey(tempTableName) Then
            If baseTableName.IsNotEmpty Then _baseTableNames.Remove(baseTableName)
            If tempTableName.IsNotEmpty Then _tempTableNames.Remove(tempTableName)
        End If

        If _baseTableNames.ContainsValue(tempTableName) Then
            ' Exit For is needed here, because removing from a Dictionary and then continuing to
            ' enumerate it would throw.
            For Each kvp As KeyValuePair(Of String, String) In _baseTableNames
                If kvp.Value = tempTableName Then
                    _baseTableNames.Remove(kvp.Key)
                    Exit For
                End If
            Next
        End If

        If Not _tempTableNames.ContainsKey(tempTableName) Then _tempTableNames.Add(tempTableName, baseTableName)

        If baseTableName.IsNotEmpty AndAlso Not _baseTableNames.ContainsKey(baseTableName) Then _baseTableNames.Add(baseTableName, tempTableName)

    End Sub

    Public Sub Remove(tempTableName As String)

        If tempTableName.IsEmpty Then Return

        If _tempTableNames.ContainsKey(tempTableName) Then

            Dim baseTableName As String = Me.GetBaseTableName(tempTableName)

            ' Removes the base's reverse entry only when it points to this temp table.
            If baseTableName.IsNotEmpty AndAlso tempTableName.IsEqual(_baseTableNames.GetValue(baseTableName), True) Then _baseTableNames.Remove(baseTableName)
            If tempTableName.IsNotEmpty Then _tempTableNames.Remove(tempTableName)
        End If

    End Sub

    ''' <summary>
    ''' Falls back to the given name when no base is mapped, so a name that is not a temp table
    ''' resolves to itself.
    ''' </summary>
    Public Function GetBaseTableName(tempTableName As String) As String

        Dim baseTableName As String = _tempTableNames.GetValue(tempTableName)

        If baseTableName.IsEmpty Then Return tempTableName

        Return baseTableName

    End Function

    Public Function GetTempTableName(baseTableName As String) As String

        Return _baseTableNames.GetValue(baseTableName)

    End Function

    Public Function ContainsBaseTable(baseTableName As String) As Boolean

        Return _baseTableNames.ContainsKey(baseTableName)

    End Function


    Public Function GetTempTableNames() As List(Of String)

        Return _tempTableNames.Keys.ToList

    End Function

    Public Function GetBaseTableNames() As List(Of String)

        Return _baseTableNames.Keys.ToList

    End Function

    Public Function ContainsTempTable(tempTableName As String) As Boolean

        Return _tempTableNames.ContainsKey(tempTableName)

    End Function


    ''' <summary>
    ''' Fügt den Namen einer geänderten Tabelle hinzu.
    ''' </summary>
    ''' <param name="tableName">Name der Tabelle.</param>
    Public Sub AddModifiedTable(tableName As String)

        _tablesModified.AddUnique(tableName, False)

    End Sub

    Public Sub AddModifiedTables(tableNames As List(Of String))

        _tablesModified.AddRangeUnique(tableNames)

    End Sub

    ''' <summary>
    ''' Returns the internal list itself, not a copy, so changes made by the caller affect the
    ''' stored set.
    ''' </summary>
    Public Function GetModifiedTableNames() As List(Of String)

        Return _tablesModified

    End Function

    Public Sub RemoveModifiedTable(tableName As String)

        _tablesModified.Remove(tableName)

    End Sub


End Class
End Namespace
