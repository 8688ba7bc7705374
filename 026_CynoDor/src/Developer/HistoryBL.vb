' Records field-level change history into the history table named by the base class, with one row
' per changed column holding date, time, the record's key triple, an optional linked-record
' triple, and the old and new value. SetOldValue followed by ArchiveValueByColumnName writes a
' single change at once. ArchiveChangesByDataTable and ArchiveDeletedRow instead queue INSERT
' commands in _sqlInsertArray and flush them with one commit through SaveHistoryChanges. Key
' information is built once per base table by CreateHistoryInfo and cached in _historyInfos, while
' the key value is reread from the selection's first row on each use. Show opens a browser on the
' history rows that belong to the record shown in the main dialog.
Imports CynoDor.Data
Imports CynoDor.Contracts.Data.Tables

Namespace Global.CynoDor.Developer

Friend Class HistoryBL
    Inherits HistoryBaseBL

    ''' <summary>
    ''' Describes one history row: the edited table with its key column and key value, an optional
    ''' linked table the row is attributed to, the changed column, and its old and new text. This is
    ''' a value type, so changing a field of a copy taken from _historyInfos leaves the cached entry
    ''' untouched.
    ''' </summary>
    Friend Structure HistoryInfoStructure
        ''' <summary>
        ''' Kartentabelle
        ''' </summary>
        Public PrimaryTable As String
        ''' <summary>
        ''' Kartenspalte
        ''' </summary>
        Public PrimaryColumn As String
        ''' <summary>
        ''' Kartenschluessel
        ''' </summary>
        Public PrimaryKey As String
        ''' <summary>
        ''' mainTab
        ''' </summary>
        Public ForeignTable As String
        ''' <summary>
        ''' mainKey
        ''' </summary>
        Public ForeignColumn As String
        ''' <summary>
        ''' mainTabKey
        ''' </summary>
        Public ForeignKey As String
        ''' <summary>
        ''' Spalte, die geändert wurde
        ''' </summary>
        Public UpdateColumn As String
        ''' <summary>
        ''' Text written to Wert_Neu; for deleted rows it is the fixed resource text rather than a
        ''' column value.
        ''' </summary>
        Public NewValue As String
        Public OldValue As String
    End Structure

    Private ReadOnly _karteiBL As KarteiBL
    ''' <summary>
    ''' INSERT commands waiting for SaveHistoryChanges; filled only when InsertIntoHistorie is
    ''' called with saveInGis False.
    ''' </summary>
    Private ReadOnly _sqlInsertArray As List(Of String)
    ''' <summary>
    ''' Cache of key information, one entry per base table, grown by one slot on each miss in
    ''' GetHistoryInfo; Nothing until the first miss.
    ''' </summary>
    Private _historyInfos() As HistoryInfoStructure
    ''' <summary>
    ''' Value captured by SetOldValue for the next ArchiveValueByColumnName call; ArchiveHelper also
    ''' overwrites it.
    ''' </summary>
    Private _oldValue As String

    Friend Sub New(karteiBL As KarteiBL, gis As Contracts.Gis.IGisData, cfg As Gcf)
        MyBase.New(gis, cfg)
        _karteiBL = karteiBL
        _sqlInsertArray = New List(Of String)
    End Sub


    ''' <summary>
    ''' Has to run before the edit so ArchiveValueByColumnName has the old value to compare; reads
    ''' only the first row of the selection.
    ''' </summary>
    Friend Sub SetOldValue(selName As String, colName As String)
        _oldValue = MiDataGis.Table(selName).GetRawValue(colName, 0)
    End Sub

    ''' <summary>
    ''' Queues one history row per column of the deleted record, with the resource text as new
    ''' value, then flushes the queue. The row-id column and the Ico column are skipped.
    ''' </summary>
    Friend Sub ArchiveDeletedRow(rowView As DataRowView)
        Dim column As DataColumn

        For Each column In rowView.Row.Table.Columns
            If column.ColumnName <> DirectCast(MiDataGis, Gis.BaseDataGis).RowId AndAlso column.ColumnName <> "Ico" Then
                ArchiveDeletedValue(rowView.Row.Table.TableName, column.ColumnName, DataTools.GetTrimmedRecValueS(rowView, column.ColumnName))
            End If
        Next

        ' Because the flush happens here, ArchiveChangesByDataTable commits once per deleted row
        ' and once more at its end for modifications.
        SaveHistoryChanges()
    End Sub
    Private Sub ArchiveDeletedValue(tblName As String, colName As String, oldValue As String)
        Dim info As HistoryInfoStructure

        info = GetHistoryInfo(tblName, colName, oldValue, CynoDor.Resources.Resources.DLG_0257)
        InsertIntoHistorie(info, False)
    End Sub

    ''' <summary>
    ''' Compares original and current versions of the table's rows and archives deletions and
    ''' per-column modifications. The views only find rows that still carry both versions, so this
    ''' has to run before the table's changes are accepted.
    ''' </summary>
    Friend Sub ArchiveChangesByDataTable(dt As DataTable)
        Dim dvdeleted As DataView = New DataView(dt, Nothing, Nothing, DataViewRowState.Deleted)
        Dim dv As DataView
        Dim drv As DataRowView
        Dim dvmodified As DataView
        Dim drvm As DataRowView
        Dim expression As String
        Dim originalValues As List(Of String)
        Dim modifiedValues As List(Of String)
        Dim i As Integer

        If dvdeleted.Count > 0 Then
            For Each drv In dvdeleted
                If drv.Row.HasVersion(DataRowVersion.Original) Then
                    ' The filter is the key column name, an equals sign and the unquoted key
                    ' value, e.g. ID=17. dv(0) is the first original row that matches.
                    expression = MiDataGis.KeyColName + "=" + CStr(drv(MiDataGis.KeyColName))
                    dv = New DataView(dt, expression, Nothing, DataViewRowState.OriginalRows)
                    ArchiveDeletedRow(dv(0))
                End If
            Next
        End If

        dvmodified = New DataView(dt, Nothing, Nothing, DataViewRowState.ModifiedCurrent)

        If dvmodified.Count > 0 Then
            For Each drvm In dvmodified
                If drvm.Row.HasVersion(DataRowVersion.Original) Then
                    expression = MiDataGis.KeyColName + "=" + CStr(drvm(MiDataGis.KeyColName))
                    dv = New DataView(dt, expression, Nothing, DataViewRowState.OriginalRows)
                    ' Both lists come from GetColumnValues in table column order, so index i maps
                    ' to dt.Columns(i). Comparing text makes, e.g., a Date whose time changed but
                    ' whose short date is the same count as unchanged.
                    originalValues = GetColumnValues(dv(0))
                    modifiedValues = GetColumnValues(drvm)

                    For i = 0 To modifiedValues.Count - 1
                        If originalValues(i) <> modifiedValues(i) Then
                            ' Only queued; nothing is written until SaveHistoryChanges at the end
                            ' of this method.
                            ArchiveHelper(dt.TableName, dt.Columns(i).ColumnName, originalValues(i), modifiedValues(i))
                        End If
                    Next
                End If
            Next
        End If

        SaveHistoryChanges()
    End Sub

    ''' <summary>
    ''' Sets _oldValue as a side effect, so a later ArchiveValueByColumnName without a fresh
    ''' SetOldValue compares against this value.
    ''' </summary>
    Private Sub ArchiveHelper(selName As String, colName As String, oldValue As String, newValue As String)
        Dim info As HistoryInfoStructure

        _oldValue = oldValue
        If _oldValue <> newValue Then
            info = GetHistoryInfo(selName, colName, _oldValue, newValue)
            InsertIntoHistorie(info, False)
        End If
    End Sub

    ''' <summary>
    ''' Rereads the column from the selection's first row and, if it differs from the value saved by
    ''' SetOldValue, writes the history row at once instead of queuing it.
    ''' </summary>
    Friend Sub ArchiveValueByColumnName(selName As String, colName As String)
        Dim info As HistoryInfoStructure
        Dim newValue As String

        newValue = MiDataGis.Table(selName).GetRawValue(colName, 0)

        If _oldValue <> newValue Then
            info = GetHistoryInfo(selName, colName, _oldValue, newValue)
            InsertIntoHistorie(info, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds one INSERT from mSqlInsert, which the base class Init fills. The eleven values follow
    ''' the column order listed in Init, and each passes through HandleQuotes. Foreign fields that
    ''' are Nothing become quoted empty strings. With saveInGis True the command runs immediately,
    ''' otherwise it is queued.
    ''' </summary>
    Private Sub InsertIntoHistorie(histInfo As HistoryInfoStructure, saveInGis As Boolean)
        Dim sqlCommand As String
        Dim sqlValues As String
        Dim editorValues As String = ""
        ' Date and time use the current culture's short patterns, so the stored text depends on
        ' the machine's regional settings.
        Dim date_Renamed As String = MiDataGis.HandleQuotes(Date.Today.ToShortDateString)
        Dim time_Renamed As String = MiDataGis.HandleQuotes(Date.Now.ToShortTimeString)
        Dim primaryKey As String = MiDataGis.HandleQuotes(histInfo.PrimaryKey)
        Dim primaryColumn As String = MiDataGis.HandleQuotes(histInfo.PrimaryColumn)
        Dim primaryTable As String = MiDataGis.HandleQuotes(histInfo.PrimaryTable)
        Dim foreignKey As String, foreignColumn As String, foreignTable As String

        If histInfo.ForeignKey IsNot Nothing Then
            foreignKey = MiDataGis.HandleQuotes(histInfo.ForeignKey)
        Else
            foreignKey = MiDataGis.HandleQuotes("")
        End If
        If histInfo.ForeignColumn IsNot Nothing Then
            foreignColumn = MiDataGis.HandleQuotes(histInfo.ForeignColumn)
        Else
            foreignColumn = MiDataGis.HandleQuotes("")
        End If
        If histInfo.ForeignTable IsNot Nothing Then
            foreignTable = MiDataGis.HandleQuotes(histInfo.ForeignTable)
        Else
            foreignTable = MiDataGis.HandleQuotes("")
        End If

        Dim updateColumn As String = MiDataGis.HandleQuotes(histInfo.UpdateColumn)
        Dim oldValue As String = MiDataGis.HandleQuotes(histInfo.OldValue)
        Dim newValue As String = MiDataGis.HandleQuotes(histInfo.NewValue)

        sqlValues = "{0},{1},{2},{3},{4},{5},{6},{7},{8},{9},{10}"
        sqlValues = String.Format(sqlValues, date_Renamed, time_Renamed, primaryKey, primaryColumn, primaryTable, foreignKey, foreignColumn,
                                  foreignTable, updateColumn, oldValue, newValue)
        ' When editor columns are configured, Init adds the Name column, and all editor values go
        ' into that single column. For example, values A and B build ", A, B", and Remove(0, 2)
        ' drops the leading separator to give "A, B".
        If mEditors IsNot Nothing Then
            Dim tmp As EditorStruct

            sqlValues += ","

            For Each tmp In mEditors
                editorValues += ", " + tmp.Value
            Next
            sqlValues += MiDataGis.HandleQuotes(editorValues.Remove(0, 2))
        End If

        ' {0} becomes the history table and {1} the value list. mSqlInsert is Nothing until
        ' InitHistory or CheckHistory has run on an open, writable table.
        sqlCommand = String.Format(mSqlInsert, mTblName, sqlValues)

        If Not saveInGis Then
            _sqlInsertArray.Add(sqlCommand)
        Else
            MiDataGis.TableMi(mTblName).RunUpdateCommand(sqlCommand, True)
        End If
    End Sub

    ''' <summary>
    ''' Runs each queued command, commits the history table once and empties the queue; with an
    ''' empty queue nothing is committed.
    ''' </summary>
    Private Sub SaveHistoryChanges()
        Dim sqlCmd As String
        If _sqlInsertArray.Count > 0 Then
            For Each sqlCmd In _sqlInsertArray
                MiDataGis.TableMi(mTblName).RunUpdateCommand(sqlCmd, False)
            Next
            MiDataGis.Table(mTblName).Commit()
            _sqlInsertArray.Clear()
        End If
    End Sub


    ''' <summary>
    ''' Opens a browser on the history rows of the record shown in the main dialog, matching the
    ''' record either as primary or as linked foreign record.
    ''' </summary>
    Friend Sub Show()
        Dim sqlCmd As String = ""
        Dim whereBed As String
        Dim key As String

        ' Without a configured key column the key is empty, so only rows with an empty key value
        ' match.
        If _karteiBL.DlgInfo.Schluesselspalte <> "" Then
            key = MiDataGis.Table(_karteiBL.GetSelectionNameMain).GetRawValue(_karteiBL.DlgInfo.Schluesselspalte, 0)
        Else
            key = ""
        End If
        ' {0} and {1} are the primary and foreign table columns compared with the dialog table
        ' {2}. {3} and {4} are the column-name columns compared with the key column name {5}. {6}
        ' and {7} are the key columns compared with the quoted key {8}.
        whereBed = " WHERE ({0}=""{2}"" AND {3}=""{5}"" AND {6}={8}) OR ({1}=""{2}"" AND {4}=""{5}"" AND {7}={8})"
        whereBed = String.Format(whereBed, COL_PRIMAERTABELLE, COL_FREMDTABELLE, _karteiBL.DlgInfo.Tabelle, COL_PRIMAERSPALTE, COL_FREMDSPALTE,
                                 _karteiBL.DlgInfo.Schluesselspalte, COL_PRIMAERSCHLUESSEL, COL_FREMDSCHLUESSEL, MiDataGis.HandleQuotes(key))

        ' An existing Historie selection is closed first so SELECT INTO can recreate it under the
        ' same name.
        If MiDataGis.Table("Historie").Open Then
            sqlCmd = "CLOSE TABLE {0} "
            sqlCmd = String.Format(sqlCmd, "Historie")
        End If

        sqlCmd += "SELECT * FROM {0} {2} INTO {1} NOSELECT BROWSE * FROM {1}"
        sqlCmd = String.Format(sqlCmd, mTblName, "Historie", whereBed)
        MiDataGis.Mido(sqlCmd)
    End Sub

    Private Function GetHistoryInfo(selname As String, colName As String, oldValue As String, newValue As String) As HistoryInfoStructure
        Dim histInfo As HistoryInfoStructure

        histInfo = GetHistoryInfo(selname, colName)

        histInfo.NewValue = newValue
        histInfo.OldValue = oldValue

        Return histInfo
    End Function

    ''' <summary>
    ''' Returns key information for the base table behind the selection, taken from the cache when
    ''' present. On a hit the key value is reread from the first row and UpdateColumn is set, while
    ''' the foreign fields keep the values stored when the entry was created.
    ''' </summary>
    Private Function GetHistoryInfo(selname As String, colName As String) As HistoryInfoStructure
        Dim info As HistoryInfoStructure
        Dim baseTblName As String = _karteiBL.GetBaseTableNameFromSelectionName(selname)

        ' For Each yields copies of the structures, so setting UpdateColumn and PrimaryKey here
        ' does not alter the cached entry.
        If _historyInfos IsNot Nothing Then
            For Each info In _historyInfos
                If info.PrimaryTable = baseTblName Then
                    info.UpdateColumn = colName

                    If info.PrimaryColumn <> "" Then
                        info.PrimaryKey = MiDataGis.Table(selname).GetRawValue(info.PrimaryColumn, 0)
                    Else
                        info.PrimaryKey = ""
                    End If

                    Return info
                End If
            Next
        End If

        If _historyInfos IsNot Nothing Then
            ' Grows the array by one slot, e.g. length 2 becomes 3, and the new entry goes to the
            ' last index.
            ReDim Preserve _historyInfos(_historyInfos.Length)
        Else
            ReDim _historyInfos(0)
        End If

        info = CreateHistoryInfo(baseTblName, selname)
        ' The cached copy has no UpdateColumn; it is set only on the returned copy, and every hit
        ' sets it again.
        _historyInfos(_historyInfos.Length - 1) = info
        info.UpdateColumn = colName

        Return info
    End Function

    ''' <summary>
    ''' The key column comes from the table's dialog configuration. Only when there is no key column
    ''' and the table is not a main dialog is a linked table looked up. The first linked table with
    ''' link entries, and its first entry, give the foreign table, column and key; otherwise the
    ''' foreign fields stay Nothing.
    ''' </summary>
    Private Function CreateHistoryInfo(tblName As String, selname As String) As HistoryInfoStructure
        Dim info As New HistoryInfoStructure
        Dim dlgInfo As GcfDialogInfo

        dlgInfo = mCFG.GetDialogInfo(tblName)

        If dlgInfo Is Nothing Then
            info.PrimaryTable = tblName
            info.PrimaryColumn = ""
        Else
            info.PrimaryTable = tblName
            info.PrimaryColumn = dlgInfo.Schluesselspalte
        End If

        If info.PrimaryColumn <> "" Then
            info.PrimaryKey = MiDataGis.Table(selname).GetRawValue(info.PrimaryColumn, 0)
        Else
            info.PrimaryKey = ""
        End If

        If info.PrimaryColumn = "" Then
            If dlgInfo Is Nothing OrElse Not dlgInfo.HauptDialog Then
                Dim linkArr As ArrayList
                linkArr = mCFG.LinkBL.GetLinkedTables(tblName)

                For Each tmp As String In linkArr
                    Dim linkInfo() As ILink.LinkInfo
                    linkInfo = mCFG.LinkBL.GetLinkInfos(tblName, tmp)

                    If linkInfo IsNot Nothing Then
                        For Each l As ILink.LinkInfo In linkInfo
                            info.ForeignTable = l.NachTab
                            info.ForeignColumn = l.NachTabKey
                            Dim selNameMain As String = _karteiBL.GetSelectionNameFromBaseTable(l.VonTab)
                            If selNameMain IsNot Nothing Then
                                ' Read from the first row of the selection for the link's source
                                ' table; without such a selection ForeignKey stays Nothing and is
                                ' written as an empty string.
                                info.ForeignKey = MiDataGis.Table(selNameMain).GetRawValue(l.VonTabKey, 0)
                            End If
                            Exit For
                        Next
                        Exit For
                    End If
                Next
            End If
        End If

        Return info
    End Function

    ''' <summary>
    ''' Turns each cell into text for comparison. Strings and booleans are used as is. Dates become
    ''' a short date, or "0" when null. Everything else has commas replaced by dots, e.g. a number
    ''' shown as 3,5 becomes 3.5.
    ''' </summary>
    Private Function GetColumnValues(drv As DataRowView) As List(Of String)
        Dim values As New List(Of String)
        Dim value As String

        For Each dc As DataColumn In drv.Row.Table.Columns
            Dim colName As String = dc.ColumnName
            Dim cellValue As Object = drv(colName)
            Dim typeName As String = dc.DataType.FullName

            If typeName = GetType(String).FullName OrElse typeName = GetType(Boolean).FullName Then
                value = cellValue.ToString
            ElseIf typeName = GetType(Date).FullName Then
                If cellValue Is DBNull.Value Then
                    value = "0"
                Else
                    value = CType(cellValue, Date).ToShortDateString
                End If
            Else
                value = cellValue.ToString.Replace(",", ".")
            End If

            values.Add(value)
        Next

        Return values
    End Function
End Class

End Namespace
