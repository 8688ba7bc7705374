' Keeps a two-way mapping between temporary table names and the base tables they come from, plus a
' separate list of table names marked as modified. Add and Remove keep both dictionaries in step:
' each temp name maps to one base name, while a base name points back only to the first temp
' registered for it. Name lookups ignore case under the current culture.
Imports CynoDor.Contracts.Gis
Imports CynoDor.Shared

Public Class SelectionManager
    Private ReadOnly _tempTableNames As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase) 'als Key den Namen des Temp Table geliefert, als Value den Namen des Base Table
    Private ReadOnly _baseTableNames As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase) 'als Key den Namen des Base Table geliefert, als Value den Namen des Temp Table

    Public Sub Add(tempTableName As String, baseTableName As String)
        ' An empty temp name, or a temp name equal to its base, is ignored, so a table never maps
        ' to itself.
        If tempTableName = baseTableName OrElse tempTableName.IsEmpty Then Exit Sub

        ' Re-adding a known temp drops its old entry and the reverse entry under the new base
        ' name; the ContainsValue pass below then clears any reverse entry still pointing at this
        ' temp under an old base name.
        If _tempTableNames.ContainsKey(tempTableName) Then
            If baseTableName.IsNotEmpty Then _baseTableNames.Remove(baseTableName)
            If tempTableName.IsNotEmpty Then _tempTableNames.Remove(tempTableName)
        End If
        If _baseTableNames.ContainsValue(tempTableName) Then  ''Eigentlich nie 
            For Each kp In _baseTableNames
                If kp.Value = tempTableName Then
                    ' The loop exits right after the removal, because continuing to enumerate a
                    ' dictionary after changing it would throw.
                    _baseTableNames.Remove(kp.Key)
                    Exit For
                End If
            Next
        End If


        If Not _tempTableNames.ContainsKey(tempTableName) Then
            _tempTableNames.Add(tempTableName, baseTableName)
        End If
        ' A base already claimed keeps its first temp: after Add("T1","B") and Add("T2","B"), both
        ' temps resolve to B, but GetTempTableName("B") still gives T1.
        If baseTableName.IsNotEmpty AndAlso Not _baseTableNames.ContainsKey(baseTableName) Then
            _baseTableNames.Add(baseTableName, tempTableName)
        End If
    End Sub

    Public Sub Remove(tempTableName As String)
        If tempTableName.IsEmpty Then Exit Sub

        If _tempTableNames.ContainsKey(tempTableName) Then
            Dim baseTableName = GetBaseTableName(tempTableName)
            ' The reverse entry is dropped only when it points back to this temp, so removing T2
            ' in the example above leaves B mapped to T1.
            If baseTableName.IsNotEmpty AndAlso tempTableName.IsEqual(_baseTableNames.GetValue(baseTableName), True) Then _baseTableNames.Remove(baseTableName)
            If tempTableName.IsNotEmpty Then _tempTableNames.Remove(tempTableName)
        End If

    End Sub

    Public Function GetBaseTableName(tempTableName As String) As String
        Dim baseName = _tempTableNames.GetValue(tempTableName)
        ' An unknown temp name, or one registered with an empty base, resolves to itself.
        Return If(baseName.IsEmpty, tempTableName, baseName)
    End Function

    Public Function GetTempTableName(baseTableName As String) As String
        Return _baseTableNames.GetValue(baseTableName)
    End Function

    Public Function ContainsBaseTable(baseTableName As String) As Boolean
        Return _baseTableNames.ContainsKey(baseTableName)
    End Function

    Public Function GetTempTableNames() As List(Of String)

        ' ToList builds a new list, so callers may change it without touching the mapping.
        Return _tempTableNames.Keys.ToList()
    End Function

    Public Function GetBaseTableNames() As List(Of String)

        Return _baseTableNames.Keys.ToList()
    End Function
    Public Function ContainsTempTable(tempTableName As String) As Boolean
        Return _tempTableNames.ContainsKey(tempTableName)
    End Function

    Private ReadOnly _tablesModified As List(Of String) = New List(Of String)
    Public Sub AddModifiedTable(tableName As String)
        _tablesModified.AddUnique(tableName, False)

    End Sub
    Public Sub AddModifiedTables(tableNames As List(Of String))
        _tablesModified.AddRangeUnique(tableNames)
    End Sub
    Public Function GetModifiedTableNames() As List(Of String)
        ' Returns the internal list itself, so changes made by the caller alter the modified set
        ' directly.
        Return _tablesModified
    End Function

    Public Sub RemoveModifiedTable(tableName As String)
        ' Removes only the first exact match, using the list's default string equality, which is
        ' case-sensitive unlike the name dictionaries.
        _tablesModified.Remove(tableName)
    End Sub
End Class
