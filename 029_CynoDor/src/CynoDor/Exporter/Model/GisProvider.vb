' Reads table metadata and table lists from the GIS layers for the exporter. GetMetaData joins a
' base metadata entry with its numbered continuation entries, and reads each one through
' GetSingleMetaData as an evaluated GetMetadata$ expression. GetAllRelations builds the list of
' exportable tables, with the current selection or the front-window table marked.
' GetRelationsByGroup then gives each entry a group taken from the Relationen table, or the
' fallback group Abfragen. AddCaption and RemoveHiddenColumns adjust the DataTables that are
' exported.
Imports CynoDor.Extensions
Imports CynoDor.Gis
Imports System.Linq

Namespace CynoDor.Exporter.Model
Public Class GisProvider

    ''' <summary>
    ''' Liefert eine json-serialisierte Zeichenkette aus allen Metadaten 
    ''' </summary>
    ''' <param name="tableName">Name der abzufragenden Tabelle</param>
    ''' <param name="key">Suchschlüssel. Sucht nach allen Einträgen mit "key"
    ''' und "key+1", "key+2" etc. Quelle:
    ''' https://www.mapinfo.com/Wordpress/support/mapbasic-how-to-load-long-metadata-entries/
    ''' </param>
    ''' <returns>Json-string</returns>
    Shared Function GetMetaData(tableName As String, key As String) As String
        ' Temporary tables return an empty string, and no metadata lookup is made for them.
        If GetInfo.DataGis.Table(tableName).Temporary Then
            Return ""
        End If
        Dim metaData As String = GetSingleMetaData(tableName, key)
        Dim hasNext As Boolean = True
        Dim nextKey As Integer = 1

        ' search for more matching keys with key+1, key+2, etc
        While hasNext
            Try
                ' A continuation key is the base key followed by a backslash, a plus sign and a
                ' counter, so key Info is followed by Info\+1, Info\+2 and so on. The loop ends at
                ' the first empty result or at any exception. The empty piece appended on the last
                ' pass leaves the text unchanged.
                Dim findKey As String = $"{key}\+{nextKey.ToString()}"
                Dim nextMetaData As String = GetSingleMetaData(tableName, findKey)
                hasNext = Not String.IsNullOrEmpty(nextMetaData)
                metaData += nextMetaData
                nextKey = nextKey + 1
            Catch ex As Exception
                hasNext = False
            End Try
        End While

        Return metaData
    End Function

    ''' <summary>
    ''' GetMetaData($tableName$, "key")
    ''' </summary>
    ''' <param name="tableName">Name der abzufragenden Tabelle</param>
    ''' <param name="key">Parameter key der Funktion GetMetaData</param>
    ''' <returns>Rückgabe des Aufrufes der Routine im AppGIS</returns>
    Shared Function GetSingleMetaData(tableName As String, key As String) As String
        ' The table name is inserted without quotes and the key is wrapped in double quotes, so
        ' table Streets and key Info give GetMetadata$(Streets, "Info"). AppGis.MiEval evaluates
        ' that expression and its result is returned.
        Dim sEx As String = $"GetMetadata$({tableName}, ""{key}"")"
        Return GetInfo.AppGis.MiEval(sEx)
    End Function

    ''' <summary>
    ''' Export Data from DataGIS
    ''' </summary>
    ''' <param name="tableList">List of tables</param>
    Shared Function GetDataTables(tableList As List(Of String)) As IEnumerable(Of DataTable)
        Return GetInfo.DataGis.ExportData(tableList)
    End Function

    Shared Function RemoveHiddenColumns(dt As DataTable) As DataTable
        Return Gis.BaseDataGis.RemoveHiddenColumns(dt, False)
    End Function

    ''' <summary>
    ''' Each column's caption comes from the MetaColumn row whose Table and Column match and whose
    ''' Key is Alias. Columns without a match keep their caption, and nothing changes while
    ''' MetaColumn is not open.
    ''' </summary>
    Shared Sub AddCaption(ByRef dt As DataTable)
        If GetInfo.DataGis.Table("MetaColumn").Open Then
            Dim metaColumn As DataTable = GetInfo.DataGis.Table("MetaColumn").GetDataTable
            For Each col As DataColumn In dt.Columns
                Dim dv As DataView = metaColumn.DefaultView
                ' Single quotes in names are doubled so the RowFilter literal stays valid, for
                ' example O'Brien becomes 'O''Brien'. Only the Value of the first matching row is
                ' used.
                dv.RowFilter = $"Table = '{dt.TableName.Replace("'", "''")}' AND Column = '{col.ColumnName.Replace("'", "''")}' AND Key = '{"Alias"}'"
                If dv.Count > 0 Then
                    col.Caption = dv(0)("Value").ToString
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' When the active selection has rows, it comes first as a preselected entry labelled Selektion
    ''' (name). Otherwise, the table named by the front window may be marked as selected.
    ''' </summary>
    Shared Function GetAllRelations() As RelationCollection
        Dim selektionsName As String = ""
        Dim ResultSelektionsName As String = ""
        Dim result As New RelationCollection
        If GetInfo.DataGis.Selection.RowCount > 0 Then
            selektionsName = GetInfo.DataGis.Selection.Name
            result.Add(New Relation With
                       {
                        .Alias = $"Selektion ({selektionsName})",
                        .Name = selektionsName,
                        .Selected = True})
            ' The selection name and its base table name are passed to CreateSelectionFromTable
            ' before the table list below is read.
            GetInfo.DataGis.CreateSelectionFromTable(GetInfo.DataGis.Selection.Name, GetInfo.DataGis.Selection.BaseTableName)
        Else
            Dim resultType As String = GetInfo.AppGis.MiEval($"WindowInfo(FrontWindow(),3)", False)
            ' Attribute 10 is read as the name to preselect only when attribute 3 of the front
            ' window parses to 2. A non-numeric result makes Integer.Parse throw.
            If Not String.IsNullOrEmpty(resultType) AndAlso Integer.Parse(resultType) = 2 Then
                ResultSelektionsName = GetInfo.AppGis.MiEval($"WindowInfo(FrontWindow(),10)", False)
            End If
        End If

        ' All tables from GetList(True) except the selection entry already added are appended in
        ' name order. With no selection, selektionsName stays empty, so only a table with an empty
        ' name would be excluded.
        result.AddRange((From tb In GetInfo.AppGis.Tables.GetList(True)
                         Where tb <> selektionsName
                         Order By tb
                         Select New Relation With {.Name = tb, .Selected = tb = ResultSelektionsName}).ToList()
                       )
        Return result
    End Function

    Shared Function GetRelationsByGroup() As RelationCollection
        Dim result As RelationCollection = GetAllRelations()

        If GetInfo.DataGis.Table("Relationen").Open Then
            Dim metaRelation As DataTable = GetInfo.DataGis.Table("Relationen").GetDataTable
            If metaRelation.Columns.Contains("Tabelle") AndAlso metaRelation.Columns.Contains("Gruppenname") Then
                ' A group is assigned only when the table name occurs in exactly one Relationen
                ' row. Names listed twice or not at all get no group here.
                For Each relation As Relation In result
                    'Tabellennamen eindeutig
                    If (From r In metaRelation
                        Where r.Field(Of String)("Tabelle") = relation.Name
                        Select r).Count = 1 Then

                        relation.Group = (From r In metaRelation
                                          Where r.Field(Of String)("Tabelle") = relation.Name
                                          Select r.Field(Of String)("Gruppenname")).First.ToString
                    End If
                Next
            End If
        End If

        'Abfragen
        For Each relation As Relation In result.Where(Function(r) String.IsNullOrEmpty(r.Group) AndAlso GetInfo.DataGis.Table(r.Name).Temporary)
            ' Temporary tables that still have no group are collected under Abfragen.
            relation.Group = "Abfragen"
        Next

        Return result
    End Function

End Class
End Namespace
