' Builds search configurations for a search dialog from search macros and their table relations in
' the data store. GetSearchConfigFromSearch loads a search macro and collects the distinct tables
' its relations touch. It then binds the stored search and result tables to those tables by
' display name, or builds them from column metadata when none are stored, and adds join clauses
' from the relations. GetSearchDataFromMacro and GetSearchConfigFromTable use the same private
' builders. Configuration errors are shown in a message box and return Nothing.
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared.Extensions

Public Class SearchBL
    Inherits BaseBL

    Public Sub New(pm As CynoDor_ProjektManagementDataStore)
        MyBase.New(pm)
    End Sub

    ''' <summary>
    ''' Diese Methode holt die Suchkonfiguration aufgrund eines Ids als Argument.
    ''' </summary>
    ''' <param name="searchId">Die Id Ist die Id der Suche, die abgefragt werden soll.</param>
    ''' <returns>Die Funktion gibt als Ergebnis die Suchkonfiguration zurück, oder Nichts, falls ein Fehler aufgetreten ist, oder keine Suche mit der übergebenen "searchId" gefunden werden konnte.</returns>
    Public Function GetSearchConfigFromSearch(searchId As Guid) As Types.Search.SearchConfig

        ' The macro is loaded together with its table relations, which every later step reads.
        Dim macro = New MacroBL(DataStore).GetMacroWithTableRelation(searchId)

        ' Both a missing macro and a macro of any other type lead to an error dialog and Nothing,
        ' so callers must handle a Nothing result.
        If macro.IsNull OrElse Not macro.MacroType = MacroTypeEnum.Suche Then

            Helper.MessageBoxOk($"Suche mit ID [{searchId}] nicht gefunden!", SharedUI.Windows.TaskDialog.TaskDialogIcon.Error)

            Return Nothing

        End If

        Dim result = macro.Search

        Dim tmpTableList As New List(Of Table)

        For Each relation In macro.TableRelations

            ' References are lazy-loaded before SourceTable, DestinationTable or DatabasePath is
            ' read. AddUnique keeps a table only once when it appears in several relations.
            relation.SourceTableReference.LazyLoad
            relation.DestinationTableReference.LazyLoad

            relation.SourceTable.DatabasePathReference.LazyLoad

            tmpTableList.AddUnique(relation.SourceTable)

            relation.DestinationTable.DatabasePathReference.LazyLoad

            tmpTableList.AddUnique(relation.DestinationTable)

        Next

        ' All tables must share one database path. For example, two tables in path A and one in
        ' path B make two groups, which gives a warning and Nothing.
        If tmpTableList.GroupBy(Function(t) t.DatabasePath.DatabasePathID).Count > 1 Then

            Helper.MessageBoxWarning($"Suche [{macro.Name}] ist nicht richtig konfiguriert!{Environment.NewLine} Die Suchtabellen müssen alle in einem Datenbankpfad liegen.")

            Return Nothing

        End If

        ' Erstellung eines SearchConfig-Objektes  
        ' Angemerkt sei, dass dies eine Ausnahme für die "Suchen"-Methoden ist. Sonst wird immer das Ergebnis über MacroConfig-Objekt aufgebaut.

        Dim sc As New Types.Search.SearchConfig With {
               .Name = If(result.Name.IsNotEmpty, result.Name, macro.Name),
               .Layout = result.Layout,
               .Advanced = result.Advanced
        }

        ' A search definition with stored tables wins over metadata. Only stored tables that have
        ' search columns are used, and each must match a related table by display name.
        If result.Tables.Count > 0 Then

            For Each searchTable In From t In result.Tables Where t.SearchColumns.Any

                Dim tbl = tmpTableList.FirstOrDefault(Function(t) t.DisplayName.IsEqual(searchTable.Name))

                If tbl.IsNull Then

                    Helper.MessageBoxWarning($"Suche [{macro.Name}] ist nicht richtig konfiguriert!{Environment.NewLine} Suchtabelle [{searchTable.Name}] ist nicht vorhanden.")

                    Return Nothing

                End If

                ' Id and Schema are always taken from the matched table, so a stale stored Id or
                ' schema is replaced.
                searchTable.Id = tbl.TableID
                searchTable.Schema = tbl.Schema

                For Each col As Types.Search.SearchColumn In searchTable.SearchColumns

                    ' Each column is linked back to its own search table object.
                    col.Table = searchTable

                    ' Each nullable advanced setting overrides the column's value only when it is
                    ' set. Otherwise the column keeps its stored value.
                    If result.Advanced.AutoComplete.HasValue Then

                        col.AutoComplete = result.Advanced.AutoComplete.Value

                    End If

                    If result.Advanced.SearchOnClear.HasValue Then

                        col.SearchOnClear = result.Advanced.SearchOnClear.Value

                    End If

                    If result.Advanced.AutoCompleteMinSearchTermLength.HasValue Then

                        col.AutoCompleteMinSearchTermLength = result.Advanced.AutoCompleteMinSearchTermLength.Value

                    End If

                    If result.Advanced.AutoCompleteMaxResults.HasValue Then

                        col.AutoCompleteMaxResults = result.Advanced.AutoCompleteMaxResults.Value

                    End If

                    If result.Advanced.AutoCompleteDelay.HasValue Then

                        col.AutoCompleteDelay = result.Advanced.AutoCompleteDelay.Value

                    End If

                    If result.Layout.SearchOperatorHasBorder IsNot Nothing Then
                        col.SearchOperatorHasBorder = result.Layout.SearchOperatorHasBorder
                    End If

                Next

                sc.Tables.Add(searchTable)

            Next

        Else

            ' Without stored tables, each related table is built from its metadata. Tables without
            ' search-dialog columns are left out.
            sc.Tables.AddRangeUnique(From t In tmpTableList Select st = GetSearchTable(t) Where st.SearchColumns.Any)

        End If

        If result.ResultTables.Count > 0 Then

            ' Stored result tables without a primary key column are skipped without a warning.
            ' Only a name that matches no related table counts as an error.
            For Each resultTable In From t In result.ResultTables Where t.ResultColumns.Any(Function(rc) rc.IsPrimaryKey)

                Dim tbl = tmpTableList.FirstOrDefault(Function(t) t.DisplayName.IsEqual(resultTable.Name))

                If tbl.IsNull Then

                    Helper.MessageBoxWarning($"Suche [{macro.Name}] ist nicht richtig konfiguriert!{Environment.NewLine} Ergebnistabelle [{resultTable.Name}] ist nicht vorhanden.")

                    Return Nothing

                End If

                resultTable.Id = tbl.TableID
                resultTable.Schema = tbl.Schema

                For Each c In resultTable.ResultColumns

                    c.Table = resultTable

                Next

                sc.ResultTables.Add(resultTable)

            Next

        Else

            ' In the metadata fallback, a table is likewise used as a result table only if at
            ' least one of its file-card columns is a primary key.
            sc.ResultTables.AddRangeUnique(From t In tmpTableList Select st = GetResultTable(t) Where st.ResultColumns.Any(Function(rc) rc.IsPrimaryKey))

        End If

        Dim rels = macro.TableRelations

        ' A usable search needs at least one relation, one search table and one result table.
        If sc.IsNull OrElse rels.IsNull OrElse rels.Count = 0 OrElse sc.Tables.Count = 0 OrElse sc.ResultTables.Count = 0 Then

            Helper.MessageBoxOk($"Suche [{macro.Name}] ist nicht richtig konfiguriert!", SharedUI.Windows.TaskDialog.TaskDialogIcon.Error)

            Return Nothing

        End If

        ' One join clause is built per relation, in relation order.
        sc.Links = (From tr In rels Select GetJoinClause(tr)).ToList

        Return sc

    End Function

    ''' <summary>
    ''' Unlike the config path, this does not check the macro type. A missing macro gives a
    ''' SearchData with only the name set, never Nothing.
    ''' </summary>
    Public Function GetSearchDataFromMacro(macroId As Guid, name As String) As Types.Search.SearchData

        Dim result As New Types.Search.SearchData With {.Name = name}

        Dim m = New MacroBL(DataStore).GetMacroWithTableRelation(macroId)

        If m.IsNull Then

            Return result

        End If

        For Each relation In m.TableRelations

            relation.SourceTableReference.LazyLoad

            ' Tables are skipped by name only when they are already in Tables. A table with no
            ' search columns is never added there, so it is built again each time it recurs in a
            ' relation.
            If result.Tables.FirstOrDefault(Function(t) t.Name = relation.SourceTable.DisplayName).IsNull Then

                Dim sTable = GetSearchTable(relation.SourceTable)

                If sTable.SearchColumns.Any Then

                    result.Tables.AddUnique(sTable)

                End If

                Dim rTable = GetResultTable(relation.SourceTable)

                ' A result table needs more than one result column, not a primary key. A table
                ' with one file-card column is left out.
                If rTable.ResultColumns.Count > 1 Then

                    result.ResultTables.AddUnique(rTable)

                End If

            End If

            relation.DestinationTableReference.LazyLoad

            If result.Tables.FirstOrDefault(Function(t) t.Name = relation.DestinationTable.DisplayName).IsNull Then

                Dim sTable = GetSearchTable(relation.DestinationTable)

                If sTable.SearchColumns.Any Then

                    result.Tables.AddUnique(sTable)

                End If

                Dim rTable = GetResultTable(relation.DestinationTable)

                If rTable.ResultColumns.Count > 1 Then

                    result.ResultTables.AddUnique(rTable)

                End If

            End If

        Next

        Return result

    End Function

    ''' <summary>
    ''' Builds a single-table config with a single-column layout, search on clear and a minimum term
    ''' length of 3. No primary-key filtering is applied and no join clauses are set.
    ''' </summary>
    Public Function GetSearchConfigFromTable(tableId As Guid) As Types.Search.SearchConfig
        Dim tbl = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetTable(tableId)

        If tbl.IsNull Then

            Return Nothing

        End If

        With New Types.Search.SearchConfig With {
            .Name = tbl.DisplayName,
            .Layout = New Types.Search.Layout With {
                .LayoutType = Types.Search.SearchLayoutType.SingleColumn
            },
            .Advanced = New Types.Search.Advanced() With {.SearchOnClear = True, .AutoCompleteMinSearchTermLength = 3}
        }
            .Tables.Add(GetSearchTable(tbl))
            Dim rTbl = GetResultTable(tbl)
            .ResultTables.Add(rTbl)
            Return .This
        End With
    End Function

#Region " Privates "

    ''' <summary>
    ''' Search columns come from the table's search-dialog columns.
    ''' </summary>
    Private Function GetSearchTable(tbl As Table) As Types.Search.SearchTable

        With New Types.Search.SearchTable

            .Name = tbl.DisplayName
            .Schema = tbl.Schema
            .Label = tbl.DisplayName
            .Id = tbl.TableID

            ' Each column's Table points to a separate TableBase copy, not to this SearchTable.
            .SearchColumns = New ObjectModel.ObservableCollection(Of Types.Search.SearchColumn)(tbl.ColumnsForSearchDialog.Select(Function(col) GetSearchColumn(col, tbl)).ToList)

            Return .This

        End With
    End Function

    Private Function GetSearchColumn(col As ColumnInfo, table As Table) As Types.Search.SearchColumn
        With New Types.Search.SearchColumn

            .Name = col.Name
            .Label = FormatDisplayName(col.DisplayName)
            .IsPrimaryKey = col.IsPrimaryKey.ConvertTo(Of Boolean)
            .Format = col.Format
            .DataType = col.Type
            .Table = GetTableBase(table)
            ' Index must have a value, or .Value throws.
            .Order = col.Index.Value
            Return .This

        End With
    End Function

    ''' <summary>
    ''' Result columns come from the table's file-card columns. Visibility follows IsForFileCard.
    ''' </summary>
    Private Function GetResultTable(tbl As Table) As Types.Search.ResultTable

        With New Types.Search.ResultTable

            .Name = tbl.DisplayName
            .Schema = tbl.Schema
            .Label = tbl.DisplayName
            .Id = tbl.TableID

            .ResultColumns = New ObjectModel.ObservableCollection(Of Types.Search.ResultColumn)(tbl.ColumnsForFileCardDialog.Select(Function(col) GetResultColumn(col, tbl)).ToList)

            Return .This

        End With
    End Function

    Private Function GetResultColumn(col As ColumnInfo, table As Table) As Types.Search.ResultColumn
        With New Types.Search.ResultColumn

            .Name = col.Name
            .Label = FormatDisplayName(col.DisplayName)
            .IsPrimaryKey = col.IsPrimaryKey.ConvertTo(Of Boolean)
            .Visible = col.IsForFileCard.ConvertTo(Of Boolean)
            .Format = col.Format
            .DataType = col.Type
            .Table = GetTableBase(table)
            .Order = col.Index.Value
            Return .This

        End With
    End Function

    ''' <summary>
    ''' A lightweight table descriptor: name and label are both the display name, plus schema and
    ''' id.
    ''' </summary>
    Private Function GetTableBase(table As Table) As Types.Search.TableBase

        With table

            Return New Types.Search.TableBase With {.Name = table.DisplayName, .Schema = table.Schema, .Label = table.DisplayName, .Id = table.TableID}

        End With

    End Function

    Private Function FormatDisplayName(name As String) As String

        ' For example, "Order_Date" becomes "Order Date".
        Return name.Replace("_", " ")

    End Function

    Private Function GetJoinClause(tr As TableRelation) As Types.Search.JoinClause

        tr.SourceTableReference.LazyLoad()
        tr.DestinationTableReference.LazyLoad()

        ' The relation type's name is parsed case-insensitively into LinkType. A name that is not
        ' a LinkType member throws.
        Dim relType = CType([Enum].Parse(GetType(Types.Search.LinkType), tr.RelationType.ToString, True), Types.Search.LinkType)

        ' Equals is kept for every link type that is not one of the four spatial ones.
        Dim compareType = Types.Search.ComparisonType.Equals

        Select Case relType
            Case Types.Search.LinkType.INTERSECTS
                compareType = Types.Search.ComparisonType.Intersects
            Case Types.Search.LinkType.CONTAINS
                compareType = Types.Search.ComparisonType.Contains
            Case Types.Search.LinkType.WITHIN
                compareType = Types.Search.ComparisonType.Within
            Case Types.Search.LinkType.OVERLAPS
                compareType = Types.Search.ComparisonType.Overlaps
        End Select

        ' The clause's link type is always JOIN. The relation's own type survives only as the
        ' comparison.
        Return New Types.Search.JoinClause(Types.Search.LinkType.JOIN, GetTableBase(tr.SourceTable), tr.SourceColumn, compareType, GetTableBase(tr.DestinationTable), tr.DestinationColumn)
    End Function

#End Region
End Class
