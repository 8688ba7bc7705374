' Evaluates the functions and default values that GCF controls define and writes their results
' into GIS table columns or into helper columns of background DataTables. Initialize reads the
' control definitions once, resolves each one's source and target base and selection tables, and
' classifies it through FunctionInfoStructure.IsInitialized into FunctionList. ExecuteFunctions
' runs the stored entries group by group in a fixed order. All steps share one list of touched
' base tables, which is then committed, or rolled back on any error, checked for deleted rows and
' handed to KarteiBL for refresh. GetTempFunctionValue serves controls without a database column
' and computes their values on demand. Old values go to HistoryBL before a column changes and are
' archived after it changes.
Imports System.Data
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports CynoDor.Contracts.Data
Imports CynoDor.Contracts.Data.Tables
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis
Imports CynoDor.Extensions
Imports CynoDor.Fehler
Imports CynoDor.Gis
Imports CynoDor.Gis.MapInfo
Imports CynoDor.Res
Imports CynoDor.Shared.Error
Imports CynoDor.Shared.Tools

Namespace Global.CynoDor.Developer
    Friend Class UpdateFunctionsBL
        ''' <summary>
        ''' Classifies an entry by where its source and target tables lie relative to the dialog's
        ''' main table. The Temp variants are for controls without a column. IsInitialized never
        ''' produces DefaultValue; Initialize assigns it directly.
        ''' </summary>
        Private Enum FunctionType As Byte
            Unknown = 0
            MainWithMain = 1
            SubWithMain = 2
            MainWithSub = 3
            SubWithSub = 4
            MainWithSelect = 5
            SubWithSelect = 6
            MainWithGrafik = 7
            DefaultValue = 8
            MainWithMainTemp = 9
            MainWithSubTemp = 10
            MainWithSelectTemp = 11
        End Enum

        ''' <summary>
        ''' Holds one function or default value of a control. As a structure it is copied on every
        ''' assignment, and a For Each variable is a copy too, so changing a loop variable never
        ''' changes the entry stored in FunctionList.
        ''' </summary>
        Private Structure FunctionInfoStructure
            ''' <summary>
            ''' Set only through the Integer constructor. Default-value entries use the
            ''' parameterless constructor and therefore carry 0.
            ''' </summary>
            Public ReadOnly CtlId As Long
            ''' <summary>
            ''' Base table of the control's dialog; its column receives the result.
            ''' </summary>
            Public VonTabBase As String
            Public VonTabSel As String
            ''' <summary>
            ''' Base table named in the control's Tabelle2 item. When it is empty, the entry is
            ''' treated as a select-type function.
            ''' </summary>
            Public NachTabBase As String
            Public NachTabSel As String

            Public Funktion As String
            Public ColumnName As String

            ''' <summary>
            ''' Filled only when LinkBL reports a link between the two base tables. A distinct
            ''' target table without links leaves Type at Unknown.
            ''' </summary>
            Public LinkInfos As ILink.LinkInfo()
            Public Type As FunctionType
            Public Condition As String

            Public Sub New(id As Long)
                CtlId = id
            End Sub

            ''' <summary>
            ''' Sets Type in place, which sticks because Initialize calls it on a local variable.
            ''' Both selection fields must be set, or Type stays at its current value (Unknown for a
            ''' new entry) and the result is False. Example: source and target are both the main
            ''' table, giving MainWithMain. With an empty ColumnName that becomes MainWithMainTemp.
            ''' </summary>
            Public Function IsInitialized(mainTable As String, grafikTable As String) As Boolean
                If (VonTabBase IsNot Nothing) AndAlso (VonTabSel IsNot Nothing) Then
                    If NachTabBase.IsNotEmpty() Then
                        If (NachTabBase = VonTabBase) Then
                            If (NachTabBase = mainTable) Then
                                Type = FunctionType.MainWithMain
                            Else
                                Type = FunctionType.SubWithSub
                            End If
                        ElseIf LinkInfos IsNot Nothing Then
                            If (NachTabBase = mainTable) Then
                                Type = FunctionType.SubWithMain
                            Else
                                ' This branch is reached only for linked targets other than the
                                ' main table. Without a target selection, only the graphic table
                                ' yields a type; any other such target stays Unknown.
                                If NachTabSel Is Nothing Then
                                    If NachTabBase = grafikTable Then Type = FunctionType.MainWithGrafik
                                Else
                                    Type = FunctionType.MainWithSub
                                End If
                            End If
                        End If
                    Else
                        If VonTabBase = mainTable Then
                            Type = FunctionType.MainWithSelect
                        Else
                            Type = FunctionType.SubWithSelect
                        End If
                    End If
                    ' In VB a Nothing string also equals "", so a missing column counts as empty.
                    ' Only three types have Temp forms. Every other column-less entry becomes
                    ' Unknown and is dropped by Initialize.
                    If ColumnName = "" Then
                        Select Case Type
                            Case FunctionType.MainWithMain
                                Type = FunctionType.MainWithMainTemp
                            Case FunctionType.MainWithSub
                                Type = FunctionType.MainWithSubTemp
                            Case FunctionType.MainWithSelect
                                Type = FunctionType.MainWithSelectTemp
                            Case Else
                                Type = FunctionType.Unknown
                        End Select
                    End If
                End If
                Return Type <> FunctionType.Unknown
            End Function

            ''' <summary>
            ''' Declared with Overloads rather than Overrides, so only calls typed as this structure
            ''' use it. Calls through Object use ValueType.ToString.
            ''' </summary>
            Public Overloads Function ToString() As String
                Return $"{CtlId} {ColumnName} {Type}"
            End Function

            ''' <summary>
            ''' Example: with no Tabelle2 target, a scalar function runs against the source
            ''' selection.
            ''' </summary>
            Public Function GetTableForExecute() As String
                Return If(NachTabBase.IsNotEmpty(), NachTabBase, VonTabSel)
            End Function ' GetTableForExecute
        End Structure

        ''' <summary>
        ''' Set once by Initialize. FunctionList is never cleared, so changes to the control
        ''' definitions are not seen during this instance's lifetime.
        ''' </summary>
        Private _FunctionListInitialized As Boolean

        Private ReadOnly Property FunctionList As List(Of FunctionInfoStructure)

        ''' <summary>
        ''' Filled by CheckForDeletedRows with selection names. It is never cleared here; the caller
        ''' reads and empties it.
        ''' </summary>
        Friend ReadOnly Property TablesToReselect As List(Of String)
        Private ReadOnly Property ParentSelNameManager As SelectionManager
        Private ReadOnly Property DataGis As IGisData
        Private ReadOnly Property SelectionNameManager As SelectionManager
        Private ReadOnly Property FunctionSelNameManager As SelectionManager
        Private ReadOnly Property HistoryBL As HistoryBL
        Private ReadOnly Property KarteiBL As KarteiBL

        ''' <summary>
        ''' The selection managers are read from KarteiBL once, here. If KarteiBL later exposes
        ''' different managers, this object keeps using these ones.
        ''' </summary>
        Friend Sub New(karteiBL As KarteiBL)
            _KarteiBL = karteiBL
            _HistoryBL = karteiBL.HistoryBL
            _DataGis = karteiBL.DataGis

            _SelectionNameManager = Me.KarteiBL.SelectionNameManager
            _FunctionSelNameManager = Me.KarteiBL.FunctionSelNameManager
            _ParentSelNameManager = Me.KarteiBL.ParentSelNameManager

            _FunctionList = New List(Of FunctionInfoStructure)
            _TablesToReselect = New List(Of String)
        End Sub ' New

        ''' <summary>
        ''' The order matters because later groups read values written by earlier ones. MainWithMain
        ''' runs a second time after the select and sub groups, so main-table formulas see their
        ''' results. Nothing is committed until every group has finished.
        ''' </summary>
        Friend Sub ExecuteFunctions()
            If Not Initialize() Then Return
            If FunctionList.Count = 0 Then Return

            ' Each ExecuteFunction call adds its source base table once. This single list drives
            ' commit, rollback, the deleted-row check and the refresh.
            Dim tablesToCommit As New List(Of String)
            Try
                ExecuteDefaultValues(tablesToCommit)
                ExecuteMainWithGrafik(tablesToCommit)
                ExecuteSubWithSub(tablesToCommit)
                ExecuteMainWithMain(tablesToCommit)
                ExecuteMainWithSub(tablesToCommit)
                ExecuteMainWithSelect(tablesToCommit)
                ExecuteSubWithSelect(tablesToCommit)
                ExecuteMainWithMain(tablesToCommit)
                ExecuteSubWithMain(tablesToCommit)
                CommitTables(tablesToCommit)

                CheckForDeletedRows(tablesToCommit)

                ' Für alle Tabellen, die wirklich endgültig geändert wurden, muss der Refresh-Flag auf true gesetzt werden.
                ' Die Kartei wird abschliessend durch SetCtlValues(...) refreshed.
                KarteiBL.AddModifiedTablesToRefresh(tablesToCommit)
            Catch ex As Exception
                ' Any failure, including one during CommitTables, rolls back every table collected
                ' so far. The exception is then rethrown.
                RollBackTables(tablesToCommit)
                ' Uses And, so both operands are always evaluated. A DeveloperException as inner
                ' cause produces a plain Exception that keeps ex as its inner exception. Every
                ' other error becomes a WarningException without an inner exception.
                If ex.InnerException.IsNotNull() And TypeOf ex.InnerException Is Fehler.DeveloperException Then
                    Throw New Exception(
                        $"{ex.Message}{Environment.NewLine}{"Bitte überprüfen Sie Ihre Funktionen in der GCF."}", ex)
                Else
                    Throw New WarningException(
                        $"{ex.Message}{Environment.NewLine}{"Bitte überprüfen Sie Ihre Funktionen in der GCF."}")
                End If
            End Try
        End Sub ' ExecuteFunctions

        ''' <summary>
        ''' For each committed base table it uses the Kartei's selection name, or else the function
        ''' temp selection. If that table has deleted rows, the selection name is queued for
        ''' reselection.
        ''' </summary>
        Private Sub CheckForDeletedRows(tablesCommitted As IEnumerable(Of String))
            For Each tableToCommit In tablesCommitted
                Dim selectionName = KarteiBL.GetSelectionNameFromBaseTable(tableToCommit)
                If selectionName.IsNull Then
                    selectionName = FunctionSelNameManager.GetTempTableName(tableToCommit)
                End If
                If selectionName IsNot Nothing AndAlso DataGis.Table(selectionName).HasDeletedRows Then
                    TablesToReselect.Add(selectionName)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Example: control 42 gives "tmpFktValue42". PrepareFunctionSelect uses the same name to
        ''' replace the placeholder {42}.
        ''' </summary>
        Private Function GetTempColName(controlId As Long) As String
            Return $"tmpFktValue{controlId.ToString()}"
        End Function

        ''' <summary>
        ''' The first entry of this control that has a Temp type decides the result, and any further
        ''' entries are ignored. Returns Nothing when the control has no Temp entry.
        ''' </summary>
        Friend Function GetTempFunctionValue(controlId As Long) As Object
            Dim fi = FunctionList.Where(Function(fi1) fi1.CtlId = controlId)
            Dim value As Object

            value = Nothing
            For Each info As FunctionInfoStructure In fi
                ' Temp entries have no column, so they get a helper column name. The change
                ' applies only to this loop copy, so the stored entry keeps its empty name and
                ' every call recomputes it.
                info.ColumnName = GetTempColName(info.CtlId)

                If info.Type = FunctionType.MainWithMainTemp Then
                    value = GetMainWithMainTempValue(info)

                    Exit For
                ElseIf info.Type = FunctionType.MainWithSelectTemp Then
                    ' Resolves placeholders on the copy, including its source table, so the next
                    ' call evaluates the rewritten function.
                    PrepareFunctionSelect(info)
                    value = GetColumnFromTableFunctionTempValue(info)

                    Exit For
                ElseIf info.Type = FunctionType.MainWithSubTemp Then
                    value = GetMainWithSubTempValue(info)

                    Exit For
                End If
            Next

            Return value
        End Function

        ''' <summary>
        ''' Caches the value as a helper column in the background DataTable of the source selection.
        ''' A column whose expression DataTable can evaluate stays live. Otherwise the value comes
        ''' from ExecuteScalar and is stored in row 0. When there is no DataTable, or anything
        ''' fails, it returns the ExecuteScalar result directly.
        ''' </summary>
        Private Function GetColumnFromTableFunctionTempValue(fi As FunctionInfoStructure) As Object
            Dim value As Object = Nothing

            Try
                Dim dt = KarteiBL.GetBackgroundDataTable(fi.VonTabSel)

                If dt.IsNotNull() Then ' wenn sich hinter VonTabSel eine DataTable befindet, dann....
                    If dt.Columns(fi.ColumnName).IsNull Then ' wenn vonGrafikCol in DataTable nicht vorhanden, dann...
                        ' The check runs before the helper column is added, so adding it does not
                        ' count as a user change when AcceptChanges is decided further down.
                        Dim noChanges As Boolean = DirectCast(dt.GetChanges(), Object).IsNull() ' Prüfen ob noch keine Änderungen der Tabelle vorliegen.
                        Dim gcfCtlInfo = KarteiBL.Gcf.GetControlInfo(fi.CtlId)

                        ' überprüfen, ob eine Spalte bestimmt werden muss und fügen vonGrafikCol in SelTable dieser hinzu
                        Dim col = New DataColumn(fi.ColumnName)
                        Dim fktString As String = fi.Funktion
                        ' Example: "INT(a+b)" becomes "(a+b)" in an Integer column. Removing the
                        ' three letters keeps the parentheses, so the expression still parses.
                        If fktString.StartsWithIC({"INT("}) Then
                            col.DataType = GetType(Integer)
                            fktString = fktString.Remove(0, 3)
                        ElseIf gcfCtlInfo.IsNotNull _
                            AndAlso gcfCtlInfo.Format.IsNotEmpty() _
                            AndAlso gcfCtlInfo.Format.ContainsIC("}") _
                            Then
                            col.DataType = GetType(Double)
                        End If
                        ' If DataTable cannot parse the expression, or the function is a SELECT,
                        ' Expression stays empty and the scalar path below supplies the value.
                        Try
                            dt.Columns.Add(col)
                            If Not fktString.ContainsIC("SELECT") Then
                                col.Expression = fktString
                            End If
                        Catch e As Exception
                        End Try

                        If col.Expression.IsEmpty Then
                            value =
                                DataGis.ExecuteScalar(fi.Funktion, fi.GetTableForExecute(), True)

                            If dt.Rows.Count > 0 Then
                                Select Case col.DataType.FullName
                                    Case "System.Double", "System.Int32", "System.Int16"
                                        ' The en-US parse is used for MapInfo results without a
                                        ' comma. Under a culture with a comma decimal separator,
                                        ' "3.5" would otherwise be read with the dot as a group
                                        ' separator and give 35.
                                        If DataGis.GisType = IGis.GisType.MapInfo AndAlso
                                           Not fi.Funktion.ContainsIC("FormatNumber$(") AndAlso
                                           Not value.ToString().ContainsIC(",") Then
                                            ' Englische Kultur verwenden, da sonst falsches Format für MapInfo
                                            dt.Rows(0)(col) =
                                                Double.Parse(value, New CultureInfo("en-US"))
                                        Else
                                            dt.Rows(0)(col) =
                                                Double.Parse(value)
                                        End If
                                    ' New columns default to String, so unless INT( or a Format
                                    ' set a type, the raw scalar is stored unchanged.
                                    Case Else
                                        dt.Rows(0)(col) = value
                                End Select
                            End If
                        End If

                        ' The current selection and the current graphic selection each get the
                        ' same helper column, so both views show the value. If the partner table
                        ' already has the column, Add throws and the outer handler returns the
                        ' ExecuteScalar result instead.
                        If dt.TableName.IsEqual(KarteiBL.GetSelectionNameCurrentGrafik(), True) _
                            OrElse dt.TableName.IsEqual(KarteiBL.GetSelectionNameCurrent(), True) Then
                            Dim aktTable As String _
                                = If(dt.TableName.IsEqual(KarteiBL.GetSelectionNameCurrentGrafik(), True),
                                     KarteiBL.GetSelectionNameCurrent(),
                                     KarteiBL.GetSelectionNameCurrentGrafik())

                            Dim dtAkt = KarteiBL.GetBackgroundDataTable(aktTable)
                            If dtAkt.IsNotNull() Then
                                Dim colAkt As New DataColumn(fi.ColumnName) With {.DataType = col.DataType}
                                dtAkt.Columns.Add(colAkt)
                                Try
                                    If Not fktString.ContainsIC("SELECT") Then
                                        colAkt.Expression = col.Expression
                                    End If
                                Catch e As Exception
                                End Try

                                If String.IsNullOrEmpty(colAkt.Expression) Then
                                    If dt.Rows.Count > 0 Then
                                        dtAkt.Rows(0)(colAkt) = dt.Rows(0)(col)
                                    End If
                                End If
                            End If
                        End If

                        ' Accepting changes on a table that already had edits would discard their
                        ' change tracking, so this happens only for a table that had none.
                        If noChanges Then ' wenn keine Änderung in SelTable vorliegt, dann Changes akzeptieren, da ja nur ein Hilfsfeld hinzugefügt wurde.
                            dt.AcceptChanges()
                        End If
                    End If

                    ' This also runs when the column already existed. A stored value is then
                    ' returned without recomputing, while an expression column recalculates by
                    ' itself.
                    If dt.Rows.Count > 0 Then
                        value = dt.Rows(0)(fi.ColumnName)
                    End If
                Else
                    value =
                        DataGis.ExecuteScalar(fi.Funktion, fi.GetTableForExecute(), True)
                End If

            Catch ex As Exception
                value =
                    DataGis.ExecuteScalar(fi.Funktion,
                                           fi.GetTableForExecute(), True)
            End Try

            Return value
        End Function

        ''' <summary>
        ''' Same caching idea as the select variant, but the expression is assigned before Add and
        ''' is not guarded. An invalid expression, or a table with no rows at the Rows(0) read,
        ''' falls into the GIS path below.
        ''' </summary>
        Private Function GetMainWithMainTempValue(ByVal fi As FunctionInfoStructure) As Object
            Dim value As Object
            Dim dt As DataTable = Nothing
            Dim funcCol As DataColumn = Nothing

            Try
                dt = KarteiBL.GetBackgroundDataTable(fi.VonTabSel)

                If dt.IsNotNull() Then ' wenn sich hinter VonTabSel eine DataTable befindet, dann....
                    If dt.Columns(fi.ColumnName) Is Nothing Then ' wenn vonGrafikCol in DataTable nicht vorhanden, dann...
                        ' überprüfen, ob eine Spalte bestimmt werden muss und fügen vonGrafikCol in SelTable dieser hinzu
                        funcCol = New DataColumn(fi.ColumnName)
                        Dim funcValue As String = fi.Funktion
                        ' Example: "INT(Flaeche*2)" leaves "(Flaeche*2)" and an Integer column.
                        ' Otherwise a control Format containing "}" makes the column Double.
                        If funcValue.StartsWithIC("INT(") Then
                            funcCol.DataType = GetType(Integer)
                            funcValue = funcValue.Remove(0, 3)
                        Else
                            Dim ctlInfo As GcfControlInfo = KarteiBL.Gcf.GetControlInfo(fi.CtlId)
                            If ctlInfo IsNot Nothing AndAlso ctlInfo.Format <> "" AndAlso ctlInfo.Format.ContainsIC("}") Then funcCol.DataType = GetType(Double)
                        End If
                        funcCol.Expression = funcValue
                        dt.Columns.Add(funcCol)
                    End If
                    value = dt.Rows(0)(fi.ColumnName)
                Else
                    value = DataGis.GetColumnFunctionTempValue(fi.VonTabSel, fi.VonTabBase,
                                                                fi.ColumnName, fi.Funktion)
                End If
            Catch ex As Exception
                value = DataGis.GetColumnFunctionTempValue(fi.VonTabSel, fi.VonTabBase,
                                                            fi.ColumnName, fi.Funktion)
                ' Stores the GIS result as a plain column in row 0, so the next call reads it from
                ' the table. Tables without rows get no cached value.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso dt.Columns(fi.ColumnName) Is Nothing Then
                    If funcCol Is Nothing Then funcCol = New DataColumn(fi.ColumnName)
                    dt.Columns.Add(funcCol)
                    dt.Rows(0)(funcCol) = value
                End If
            End Try

            Return value
        End Function

        ''' <summary>
        ''' Reads the value from the background DataTable of the target selection. With no condition
        ''' and exactly one source row, Funktion is first tried as a column name of row 0. A
        ''' non-column text such as "Sum(x)" throws there and is evaluated by Compute instead. Any
        ''' failure falls back to the GIS layer, which uses the link infos.
        ''' </summary>
        Private Function GetMainWithSubTempValue(fi As FunctionInfoStructure) As Object
            Dim selTable As DataTable = Nothing
            Dim value As Object

            Try
                selTable = KarteiBL.GetBackgroundDataTable(fi.VonTabSel)
                Dim tempSelTable As DataTable = KarteiBL.GetBackgroundDataTable(fi.NachTabSel)

                If String.IsNullOrEmpty(fi.Condition) AndAlso selTable.Rows.Count = 1 Then
                    Try
                        value = tempSelTable.Rows(0)(fi.Funktion)
                    Catch
                        ' Compute takes an aggregate expression and a filter. An empty filter
                        ' means all rows.
                        value = tempSelTable.Compute(fi.Funktion, fi.Condition)
                    End Try
                Else
                    value = tempSelTable.Compute(fi.Funktion, fi.Condition)
                End If
            Catch
                value = DataGis.GetColumnFromTableFunctionTempValue(fi.VonTabSel, fi.VonTabBase,
                                                                     fi.NachTabSel, fi.NachTabBase,
                                                                     fi.ColumnName, fi.Funktion, fi.LinkInfos)
            End Try

            If selTable Is Nothing Then Return value
            Dim noChanges As Boolean = selTable.GetChanges() Is Nothing
            Dim col As New DataColumn(fi.ColumnName)
            ' The runtime type of the value sets the column type, e.g. Double for a Sum over a
            ' Double column. DBNull gets an Integer column.
            If Not value Is DBNull.Value Then
                col.DataType = value.GetType()
            Else
                col.DataType = GetType(Integer)
            End If
            ' An existing column keeps its type, and the assignment below then converts the value
            ' into it.
            If selTable.Columns(fi.ColumnName) Is Nothing Then selTable.Columns.Add(col)

            If selTable.Rows.Count > 0 Then selTable.Rows(0)(fi.ColumnName) = value
            If noChanges Then selTable.AcceptChanges()
            Return value
        End Function

        ''' <summary>
        ''' Errors are swallowed. The first failing table ends the loop, and the tables after it are
        ''' left as they are.
        ''' </summary>
        Private Sub RollBackTables(tablesToCommit As IEnumerable(Of String))
            Try
                For Each table In tablesToCommit
                    DataGis.Table(table).Rollback()
                Next
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Commits in the order tables were first touched. An exception propagates to
        ''' ExecuteFunctions, which rolls back the whole list.
        ''' </summary>
        Private Sub CommitTables(tablesToCommit As IEnumerable(Of String))
            For Each table In tablesToCommit
                DataGis.Table(table).Commit()
            Next
        End Sub

        ''' <summary>
        ''' Like the other Execute* groups, this runs the matching entries in FunctionList order.
        ''' </summary>
        Private Sub ExecuteMainWithGrafik(tablesToCommit As List(Of String))
            For Each fi In FunctionList.Where(
                Function(fi1) fi1.Type = FunctionType.MainWithGrafik)
                ExecuteFunction(fi, tablesToCommit)
            Next
        End Sub

        Private Sub ExecuteMainWithMain(tablesToCommit As List(Of String))
            For Each fi In FunctionList.AsEnumerable().Where(
                Function(fi1) fi1.Type = FunctionType.MainWithMain)
                ExecuteFunction(fi, tablesToCommit)
            Next
        End Sub

        Private Sub ExecuteSubWithSub(tablesToCommit As List(Of String))
            For Each fi In FunctionList.AsEnumerable().Where(
                Function(fi1) fi1.Type = FunctionType.SubWithSub)
                ExecuteFunction(fi, tablesToCommit)
            Next
        End Sub

        Private Sub ExecuteSubWithMain(tablesToCommit As List(Of String))
            For Each fi In FunctionList.AsEnumerable().Where(
                Function(fi1) fi1.Type = FunctionType.SubWithMain)
                ExecuteFunction(fi, tablesToCommit)
            Next
        End Sub

        Private Sub ExecuteMainWithSub(tablesToCommit As List(Of String))
            For Each fi In FunctionList.AsEnumerable().Where(
                Function(fi1) fi1.Type = FunctionType.MainWithSub)
                ExecuteFunction(fi, tablesToCommit)
            Next
        End Sub

        ''' <summary>
        ''' On the current selection the default applies only when row 0 holds an empty or zero
        ''' value. Other tables are updated through a filtered temporary table. Their base table is
        ''' added to the commit list only if matching rows exist.
        ''' </summary>
        Private Sub ExecuteDefaultValues(tablesToCommit As List(Of String))
            Dim value As String = Nothing

            For Each fi In FunctionList.AsEnumerable().Where(
                Function(fi1) fi1.Type = FunctionType.DefaultValue)
                Dim table = DataGis.Table(fi.VonTabSel)
                If fi.VonTabSel = KarteiBL.GetSelectionNameCurrent() Then
                    ' Only row 0 is checked, so the current selection is treated as one record.
                    Dim rowValue As String = CStr(table.GetRawValue(fi.ColumnName, 0))
                    If IsNullValue(rowValue) Then
                        ' For DefaultValue, ExecuteFunction records old values but leaves its
                        ' update flag False, so history archiving is not called on this path.
                        ExecuteFunction(fi, tablesToCommit)
                    End If
                Else
                    ' On other tables, only rows whose column holds 0 (numbers) or an empty quoted
                    ' string (text) are gathered in a tmp table and get the default. Label columns
                    ' and columns of other types (date, logical) are skipped.
                    Dim colType = table.Column(fi.ColumnName).DataTyp
                    If colType <> IGisData.ITable.IColumn.ColDataType.Label Then
                        Select Case colType
                            Case IGisData.ITable.IColumn.ColDataType.Byte,
                                 IGisData.ITable.IColumn.ColDataType.Int,
                                 IGisData.ITable.IColumn.ColDataType.Float,
                                 IGisData.ITable.IColumn.ColDataType.Double
                                value = "0"
                            Case IGisData.ITable.IColumn.ColDataType.Memo,
                                 IGisData.ITable.IColumn.ColDataType.Text
                                value = table.HandleQuotes("")
                            Case Else
                                value = Nothing
                        End Select
                        If value Is Nothing Then Continue For
                        ' Example: selection "SelA" with a numeric column "Nr" creates "tmpSelA"
                        ' filtered by "Nr = 0" in the column's SQL name form.
                        Dim tableName = $"tmp{fi.VonTabSel}"
                        Dim whereStr = $"{table.Column(fi.ColumnName).NameSql} = {value}"
                        ' Feststellen ob in Selectiontable Datensaetze vorhanden sind oder nicht
                        DataGis.CreateTempTable(fi.VonTabSel, tableName, whereStr)

                        Try
                            If DataGis.Table(tableName).Rows.Count > 0 Then
                                tablesToCommit.AddUnique(fi.VonTabBase, False)
                                PrepareHistory(fi)
                                DataGis.Table(tableName).Column(fi.ColumnName).UpdateWithFunction(fi.Funktion)
                                UpdateHistory(fi)
                            End If
                        Finally
                            ' The temporary table is closed even when the update throws, and the
                            ' exception still propagates to ExecuteFunctions.
                            DataGis.Table(tableName).Close()
                        End Try
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Nothing, "", "0" and "0.0" count as unset, while "5" and "abc" do not. CDbl reads the
        ''' string with the current culture.
        ''' </summary>
        Private Function IsNullValue(val As String) As Boolean
            If String.IsNullOrEmpty(val) Then Return True
            If val.IsNumeric() Then
                Dim d = CDbl(val)
                If d = 0 Then Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Replaces {Table} placeholders with the user table names of their selections. If any "{"
        ''' remains, the entry is skipped. Only the loop copy is rewritten, so each run resolves the
        ''' placeholders again.
        ''' </summary>
        Private Sub ExecuteMainWithSelect(tablesToCommit As List(Of String))
            For Each fi In FunctionList.AsEnumerable().Where(
                Function(fi1) fi1.Type = FunctionType.MainWithSelect)
                fi.Funktion = PrepareFunctionSelect(fi.Funktion)
                If Not fi.Funktion.ContainsIC("{") Then ExecuteFunction(fi, tablesToCommit)
            Next
        End Sub

        Private Sub ExecuteSubWithSelect(tablesToCommit As List(Of String))
            For Each fi In FunctionList.AsEnumerable().Where(
                Function(fi1) fi1.Type = FunctionType.SubWithSelect)
                fi.Funktion = PrepareFunctionSelect(fi.Funktion)
                If Not fi.Funktion.ContainsIC("{") Then ExecuteFunction(fi, tablesToCommit)
            Next
        End Sub


        ''' <summary>
        ''' Runs only when DataGis can be viewed as MapInfo. Sends "SET" with the table's
        ''' coordinate-system clause, so the geometry functions that follow use that table's system.
        ''' </summary>
        Private Sub SetCoordSys(tblName As String)
            Dim midatagis = DataGis.ToMIDataGis()

            If midatagis.IsNull Then
                Return
            End If

            Dim tableCoordSys As String = midatagis.Table(tblName).CoordSysString

            If tableCoordSys.IsNotEmpty Then
                midatagis.Mido($"SET {tableCoordSys}")
            End If
        End Sub

        ''' <summary>
        ''' The table is added to the commit list first, so even a failing function's table is
        ''' rolled back. For the table-to-table types the result is computed into a temporary table
        ''' and compared by NeedToUpdate. The column is written, and history archived, only when
        ''' some value differs.
        ''' </summary>
        Private Sub ExecuteFunction(fi As FunctionInfoStructure, tablesToCommit As List(Of String))
            tablesToCommit.AddUnique(fi.VonTabBase, False)

            PrepareHistory(fi)

            Dim functionUpdated As Boolean = False
            Select Case fi.Type
                Case FunctionType.MainWithGrafik

                    ' Builds "tmpGrafik" from the graphic table through the link infos. It serves
                    ' as the second table for the preparation and the update.
                    DataGis.CreateTempTable(fi.NachTabBase, "tmpGrafik", fi.LinkInfos)
                    SetCoordSys(fi.VonTabSel)

                    Dim tmpTable As String = Nothing
                    Try
                        ' feststellen, ob geaendert wurde
                        tmpTable = DataGis.Table(fi.VonTabSel).Column(fi.ColumnName).PrepareFunctionValue(
                            fi.Funktion, "tmpGrafik", fi.LinkInfos)
                        ' The temporary table is dropped and its name cleared right away, so the
                        ' Finally block does not try to drop it a second time.
                        functionUpdated = NeedToUpdate(tmpTable, fi)
                        DataGis.Table(tmpTable).Drop()
                        tmpTable = Nothing

                        If functionUpdated Then
                            DataGis.Table(fi.VonTabSel).Column(fi.ColumnName).UpdateWithFunction(
                                fi.Funktion, "tmpGrafik", fi.LinkInfos)
                        End If

                    Catch ex As Exception
                        ' Errors from graphic functions are only logged. They do not abort the run
                        ' or trigger a rollback.
                        ApplicationInfoDev.GetInfo.Protocol.Write(
                            New Fehler.DeveloperException(fi.CtlId, ex))
                    Finally
                        If Not String.IsNullOrEmpty(tmpTable) Then
                            DataGis.Table(tmpTable).Drop()
                        End If
                    End Try

                    ' Outside the Try block, so "tmpGrafik" is closed after both success and
                    ' logged failure.
                    DataGis.Table("tmpGrafik").Close()
                Case FunctionType.MainWithMain, FunctionType.SubWithSub

                    SetCoordSys(fi.VonTabSel)

                    Dim tmpTable As String = Nothing
                    Try
                        ' feststellen, ob geaendert wurde
                        tmpTable = DataGis.Table(fi.VonTabSel).Column(fi.ColumnName).PrepareFunctionValue(fi.Funktion)
                        functionUpdated = NeedToUpdate(tmpTable, fi)
                        DataGis.Table(tmpTable).Drop()
                        tmpTable = Nothing
                        If functionUpdated Then
                            DataGis.Table(fi.VonTabSel).Column(fi.ColumnName).UpdateWithFunction(fi.Funktion)
                        End If
                    Catch ex As Exception
                        ' Tagging the exception with the control id makes ExecuteFunctions roll
                        ' back and report it with the GCF hint.
                        Throw New Fehler.DeveloperException(fi.CtlId, ex)
                    Finally
                        If Not String.IsNullOrEmpty(tmpTable) Then
                            DataGis.Table(tmpTable).Drop()
                        End If
                    End Try

                Case FunctionType.SubWithMain, FunctionType.MainWithSub

                    SetCoordSys(fi.VonTabSel)

                    Dim tmpTable As String = Nothing
                    Try
                        ' feststellen, ob geaendert wurde
                        tmpTable = DataGis.Table(fi.VonTabSel).Column(fi.ColumnName).PrepareFunctionValue(
                            fi.Funktion, fi.NachTabSel,
                            fi.LinkInfos)
                        functionUpdated = NeedToUpdate(tmpTable, fi)
                        If functionUpdated Then
                            DataGis.Table(fi.VonTabSel).Column(fi.ColumnName).UpdateWithFunction(
                                fi.Funktion, fi.NachTabSel,
                                fi.LinkInfos)
                        End If
                    Catch ex As Exception
                        Throw New Fehler.DeveloperException(fi.CtlId, ex)
                    Finally
                        ' Only tables that report TableType Temp are dropped. A returned name of a
                        ' non-temporary table is left in place.
                        If Not String.IsNullOrEmpty(tmpTable) AndAlso DataGis.Table(tmpTable).TableType = IGis.TableType.Temp Then
                            DataGis.Table(tmpTable).Drop()
                        End If
                    End Try
                Case FunctionType.MainWithSelect, FunctionType.SubWithSelect
                    Dim scalarValue As String

                    ' No change check is made on this path, so functionUpdated stays False and no
                    ' history is archived.
                    scalarValue = DataGis.ExecuteScalar(fi.Funktion, fi.GetTableForExecute(), True)
                    DataGis.Table(fi.VonTabSel).Column(fi.ColumnName).UpdateWithValue(scalarValue)
                Case FunctionType.DefaultValue
                    ' Only the current selection is updated here. ExecuteDefaultValues handles
                    ' defaults on other tables itself.
                    If fi.VonTabSel = KarteiBL.GetSelectionNameCurrent Then
                        DataGis.Table(fi.VonTabSel).Column(fi.ColumnName).UpdateWithFunction(fi.Funktion)
                    End If
                Case Else
            End Select

            If functionUpdated Then UpdateHistory(fi)

        End Sub

        ''' <summary>
        ''' Compares each source row with the computed temporary table and stops at the first
        ''' difference. For the single-result types SubWithMain and MainWithSub, temporary row 0 is
        ''' compared with every source row. Date, logical and other column types never cause an
        ''' update.
        ''' </summary>
        Private Function NeedToUpdate(tmpTable As String, fi As FunctionInfoStructure) As Boolean
            Dim update As Boolean = False
            For i As Integer = 0 To DataGis.Table(fi.VonTabSel).Rows.Count - 1
                Dim rowIdx As Integer = i
                If (fi.Type = FunctionType.SubWithMain OrElse
                    fi.Type = FunctionType.MainWithSub) Then
                    rowIdx = 0
                End If
                Dim firstVal As String =
                    CStr(DataGis.Table(fi.VonTabSel).GetRawValue(fi.ColumnName, i))
                Dim secondVal As String = CStr(DataGis.Table(tmpTable).GetRawValue(fi.ColumnName, rowIdx))

                Select Case DataGis.Table(fi.VonTabSel).Column(fi.ColumnName).DataTyp
                    Case IGisData.ITable.IColumn.ColDataType.Float, IGisData.ITable.IColumn.ColDataType.Double
                        If firstVal = "" Then firstVal = "0"
                        If secondVal = "" Then secondVal = "0"
                        ' Both values are parsed with en-US and compared at two decimals. 1.234
                        ' and 1.2349 both give "1.23", so there is no update. 1.234 against 1.236
                        ' gives "1.23" against "1.24", so there is an update.
                        Dim tabDouble As Double = Double.Parse(firstVal, System.Globalization.CultureInfo.GetCultureInfoByIetfLanguageTag("en-US"))
                        Dim funcDouble As Double = Double.Parse(secondVal, System.Globalization.CultureInfo.GetCultureInfoByIetfLanguageTag("en-US"))

                        ' Zuweisungen auf gleiche Ks runden
                        If (tabDouble.ToString("N2") <> funcDouble.ToString("N2")) Then
                            update = True
                            Exit For
                        End If
                    Case IGisData.ITable.IColumn.ColDataType.Byte, IGisData.ITable.IColumn.ColDataType.Int
                        If firstVal = "" Then firstVal = "0"
                        If secondVal = "" Then secondVal = "0"
                        Dim d As Double
                        d = Double.Parse(secondVal, System.Globalization.CultureInfo.GetCultureInfoByIetfLanguageTag("en-US"))
                        ' The computed value is rounded with Math.Round's default banker's
                        ' rounding: "2.5" becomes 2 and "3.6" becomes 4. A value outside the
                        ' Integer range makes Integer.Parse throw.
                        secondVal = CStr(Integer.Parse(CStr(Math.Round(d, 0))))
                        If (Integer.Parse(firstVal) <> Integer.Parse(secondVal)) Then
                            update = True
                            Exit For
                        End If
                    Case IGisData.ITable.IColumn.ColDataType.Label,
                         IGisData.ITable.IColumn.ColDataType.Memo,
                         IGisData.ITable.IColumn.ColDataType.Text
                        If Not firstVal.IsEqual(secondVal, True) Then
                            update = True
                            Exit For
                        End If
                    Case Else
                End Select
            Next

            Return update
        End Function

        ''' <summary>
        ''' A numeric placeholder such as {17} becomes tmpFktValue17. A table name placeholder
        ''' becomes the table's selection name. In the second case the entry's source base and
        ''' selection are also switched to that table, so GetTableForExecute and the
        ''' background-table lookup use the last table named.
        ''' </summary>
        Private Sub PrepareFunctionSelect(ByRef fi As FunctionInfoStructure)
            Dim functionValue As String = Nothing
            Dim matches As MatchCollection = Regex.Matches(fi.Funktion, "{\w*}")

            For Each match As Match In matches

                Dim str As String = match.Value.TrimStart("{"c).TrimEnd("}"c)

                If Regexp.IsInteger(str) Then
                    functionValue = GetTempColName(Long.Parse(str))
                Else
                    fi.VonTabBase = match.Value.TrimStart("{"c).TrimEnd("}"c)
                    If fi.VonTabBase = KarteiBL.DlgInfo.Tabelle Then
                        fi.VonTabSel = KarteiBL.GetSelectionNameCurrent()
                    ElseIf fi.VonTabBase = KarteiBL.DlgInfo.Grafiktabelle Then
                        fi.VonTabSel = KarteiBL.GetSelectionNameCurrentGrafik()
                    Else
                        fi.VonTabSel = SelectionNameManager.GetTempTableName(fi.VonTabBase)
                    End If

                    If Not fi.VonTabSel Is Nothing AndAlso fi.VonTabSel <> "" Then
                        functionValue = fi.VonTabSel
                    Else
                        functionValue = Nothing
                    End If
                End If
                'Ist ein FunctionValue vorhanden, wird er anstelle des Platzhalters eingetragen
                If str <> "" AndAlso functionValue <> "" Then _
                    fi.Funktion = fi.Funktion.Replace(match.Value, functionValue)

            Next
        End Sub

        ''' <summary>
        ''' Unlike the ByRef overload, it substitutes the GIS user table name and maps the dialog's
        ''' main table to the main selection rather than the current one. Placeholders it cannot
        ''' resolve stay, which makes the callers skip the function.
        ''' </summary>
        Friend Function PrepareFunctionSelect(fkt As String) As String
            Dim tableName As String
            Dim matches As MatchCollection = Regex.Matches(fkt, "{\w*}")

            For Each match As Match In matches
                Dim str As String = match.Value.TrimStart("{"c).TrimEnd("}"c)

                If str = KarteiBL.DlgInfo.Tabelle Then
                    tableName = KarteiBL.GetSelectionNameMain()
                Else
                    tableName = SelectionNameManager.GetTempTableName(str)
                End If

                If Not tableName Is Nothing AndAlso tableName <> "" Then _
                    fkt = fkt.Replace(match.Value, DataGis.Table(tableName).UserTableName)
            Next

            Return fkt
        End Function

        ''' <summary>
        ''' Runs only once per instance. Function controls come first, classified by IsInitialized;
        ''' default-value controls follow as DefaultValue entries. Entries whose source selection
        ''' cannot be resolved are not stored.
        ''' </summary>
        Private Function Initialize() As Boolean
            If _FunctionListInitialized Then Return True

            Dim dialogId As Long
            Dim table As String = Nothing

            Dim fktInfos = GetAllCtlsWithFunctions()
            If fktInfos.IsNotNull Then
                For Each ctlInfo As GcfControlInfo In fktInfos
                    Dim func As New FunctionInfoStructure(ctlInfo.Id) With {
                            .Funktion = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Funktion),
                            .Condition = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Bedingung),
                            .NachTabBase = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Tabelle2)
                        }

                    ' DialogInfo nur einmal für neue Kontrollinstanz ermitteln
                    Dim ctlDialogId = ctlInfo.DialogId
                    ' dialogId starts at 0 and the query only returns DialogID > 0, so the first
                    ' control always triggers the dialog lookup. After that, the lookup is
                    ' repeated only when the dialog id changes.
                    If Not ctlDialogId = dialogId Then
                        dialogId = ctlDialogId
                        Dim gcfDialogInfo = KarteiBL.Gcf.GetDialogInfo(dialogId)
                        table = gcfDialogInfo.Tabelle
                    End If

                    func.VonTabBase = table
                    If KarteiBL.Gcf.LinkBL.LinkExists(func.VonTabBase, func.NachTabBase) _
                        Then func.LinkInfos = KarteiBL.Gcf.LinkBL.GetLinkInfos(func.VonTabBase, func.NachTabBase)

                    ' The current selection applies to controls of this dialog. The graphic
                    ' selection applies when the dialog's table is the graphic table. Any other
                    ' table uses the temp selection, which may be Nothing and then drops the
                    ' entry.
                    If dialogId = KarteiBL.DlgInfo.Id Then
                        func.VonTabSel = KarteiBL.GetSelectionNameCurrent()
                    ElseIf func.VonTabBase = KarteiBL.DlgInfo.Grafiktabelle Then
                        func.VonTabSel = KarteiBL.GetSelectionNameCurrentGrafik()
                    Else
                        func.VonTabSel = SelectionNameManager.GetTempTableName(func.VonTabBase)
                    End If

                    ' A target equal to the source reuses the source selection, and no target
                    ' gives "". Graphic targets use the current graphic selection, and all others
                    ' use the function temp selection.
                    If func.VonTabBase = func.NachTabBase Then
                        func.NachTabSel = func.VonTabSel
                    ElseIf func.NachTabBase = "" Then
                        func.NachTabSel = ""
                    ElseIf func.NachTabBase = KarteiBL.DlgInfo.Grafiktabelle Then
                        func.NachTabSel = KarteiBL.GetSelectionNameCurrentGrafik()
                    Else
                        func.NachTabSel = FunctionSelNameManager.GetTempTableName(func.NachTabBase)
                    End If

                    func.ColumnName = ctlInfo.DbSpalte
                    If func.IsInitialized(KarteiBL.DlgInfo.Tabelle, KarteiBL.DlgInfo.Grafiktabelle) Then
                        ' For SubWithMain the target is the parent's selection. With a parent
                        ' manager it is that manager's temp table. Without one, the main selection
                        ' is used, and only when the target is the dialog's table.
                        If func.Type = FunctionType.SubWithMain Then
                            If ParentSelNameManager Is Nothing Then
                                If func.NachTabBase = KarteiBL.DlgInfo.Tabelle Then
                                    func.NachTabSel = KarteiBL.GetSelectionNameMain()
                                End If
                            Else
                                func.NachTabSel = ParentSelNameManager.GetTempTableName(func.NachTabBase)
                            End If
                        End If

                        ' Falls für dieses Ctl mehrere Funktionen vorhanden sind, so merken wir uns alle Funktionen für dieses Ctl in der Liste 'FunctionList'
                        FunctionList.Add(func)
                    Else
                        ' DialogbasisTabelle ist nicht selektiert und wird deswegen nicht behandelt
                    End If
                Next
            End If


            ' dialogId and table carry over from the loop above, so a matching dialog id skips the
            ' lookup.
            Dim defaultInfos = GetAllCtlsWithDefaultValues()
            If Not defaultInfos Is Nothing Then
                For Each ctlInfo As GcfControlInfo In defaultInfos
                    Dim func As New FunctionInfoStructure With {
                            .Funktion = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.DefaultWert),
                            .NachTabBase = ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.Tabelle2),
                            .ColumnName = ctlInfo.DbSpalte,
                            .Type = FunctionType.DefaultValue
                        }
                    ' Ctl befindet sich in Haupttabelle oder in Subtabelle, dann ist die VonTabBase,-Sel immer in KarteiBL.DlgInfo
                    ' Ctl Steuerduplikate ist in keiner Tabelle abgelegt, dann ist die VonTabBase,-Sel auch KarteiBL.DlgInfo
                    ' sonst müsste herausfinden in welcher anderen Tabelle sich die VonTabellen befindet

                    Dim ctlDialogId = ctlInfo.DialogId
                    If ctlDialogId = KarteiBL.DlgInfo.Id Then
                        func.VonTabSel = KarteiBL.GetSelectionNameCurrent()
                        func.VonTabBase = KarteiBL.DlgInfo.Tabelle
                    Else
                        If Not ctlDialogId = dialogId Then
                            dialogId = ctlDialogId
                            Dim gcfDialogInfo = KarteiBL.Gcf.GetDialogInfo(dialogId)
                            table = gcfDialogInfo.Tabelle
                        End If
                        func.VonTabBase = table
                        func.VonTabSel = SelectionNameManager.GetTempTableName(func.VonTabBase)
                    End If

                    If Not func.VonTabSel Is Nothing Then
                        ' Falls für dieses Ctl mehrere Funktionen vorhanden sind, so merken wir uns alle Funktionen für dieses Ctl in der Liste 'FunctionList'
                        FunctionList.Add(func)
                    Else
                        ' DialogbasisTabelle ist nicht selektiert und wird deswegen nicht behandelt
                    End If
                Next
            End If

            ' Zwischenzeitlich speichern, dass für dieses BL alle 'FunctionInfo's intialisiert sind
            _FunctionListInitialized = True

            Return _FunctionListInitialized
        End Function

        ''' <summary>
        ''' The enum name is interpolated into the filter, so it matches controls whose Funktion
        ''' text contains "Funktion=". Read-only Karteien get only controls without a database
        ''' column, whose values are computed but never written.
        ''' </summary>
        Private Function GetAllCtlsWithFunctions() As List(Of IGcfControlInfo)
            If Not KarteiBL.IsReadOnly Then
                Dim fkts =
                        KarteiBL.Gcf.GetControlInfos(
                            $"DialogID > 0 AND Funktion LIKE '*{IGcfControlInfo.ItemNameEnum.Funktion}=*'")
                Return fkts
            Else
                Dim fkts =
                        KarteiBL.Gcf.GetControlInfos(
                            $"DialogID > 0 AND Funktion LIKE '*{IGcfControlInfo.ItemNameEnum.Funktion}=*' AND DBSpalte Is Null")
                Return fkts
            End If
        End Function

        ''' <summary>
        ''' Same filter as the private overload, restricted to one dialog id.
        ''' </summary>
        Public Function GetAllCtlsWithFunctions(dialogId As Integer) As List(Of IGcfControlInfo)
            If Not KarteiBL.IsReadOnly Then
                Return (
                        KarteiBL.Gcf.GetControlInfos(
                            $"DialogID = {dialogId} And Funktion Like '*{IGcfControlInfo.ItemNameEnum.Funktion}=*'"))
            Else
                Return (
                        KarteiBL.Gcf.GetControlInfos(
                            $"DialogID = {dialogId} AND Funktion LIKE '*{IGcfControlInfo.ItemNameEnum.Funktion}=*' AND DBSpalte Is Null"))
            End If
        End Function

        ''' <summary>
        ''' Read-only Karteien return Nothing, so Initialize adds no defaults for them.
        ''' </summary>
        Private Function GetAllCtlsWithDefaultValues() As List(Of IGcfControlInfo)
            If Not KarteiBL.IsReadOnly Then
                Return _
                    KarteiBL.Gcf.GetControlInfos(
                        $"DialogID > 0 AND Funktion LIKE '*{IGcfControlInfo.ItemNameEnum.DefaultWert}=*'")
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Must run before the column is changed, so the old values can be archived afterwards.
        ''' </summary>
        Private Sub PrepareHistory(fi As FunctionInfoStructure)
            If KarteiBL.HasHistory Then
                ' Sichern der aktuellen Werte
                HistoryBL.SetOldValue(fi.VonTabSel, fi.ColumnName)
            End If
        End Sub

        Private Sub UpdateHistory(fi As FunctionInfoStructure)
            If KarteiBL.HasHistory Then
                ' Archivierung der bisherigen und setzen des Status der aktuellen Werte auf geaendert
                HistoryBL.ArchiveValueByColumnName(fi.VonTabSel, fi.ColumnName)
            End If
        End Sub
    End Class ' UpdateFunctionsBL
End Namespace
